using System.Windows.Forms;
using Galtarix.RENLETEC.Error;

namespace Galtarix.RENLETEC.Forms
{
    /// <summary>Puts the product's name in place of {ProductName} and {ProductAbbreviation} in the texts of a window.</summary>
    public class DorvolinFormResourceManager
    {
        /// <summary>
        /// A control, its children and its menus and tool strips. Only a text with a token is set
        /// (setting the text of a date picker or a spinner sets its value).
        /// </summary>
        public static void ReplaceProductTokens(Control oControl)
        {
            string strText = DorvolinResourceManager.ReplaceProductTokens(oControl.Text);
            if (strText != oControl.Text)
                oControl.Text = strText;
            if (oControl is ToolStrip)
                ReplaceProductTokens(((ToolStrip)oControl).Items);
            Form oForm = oControl as Form;
            if (oForm != null && oForm.Menu != null)
                ReplaceProductTokens(oForm.Menu);
            foreach (Control oChild in oControl.Controls)
                ReplaceProductTokens(oChild);
        }

        public static void ReplaceProductTokens(ToolStrip oToolStrip)
        {
            ReplaceProductTokens((Control)oToolStrip);
        }

        public static void ReplaceProductTokens(MenuStrip oMenuStrip)
        {
            ReplaceProductTokens((Control)oMenuStrip);
        }

        public static void ReplaceProductTokens(Menu oMenu)
        {
            MenuItem oItem = oMenu as MenuItem;
            if (oItem != null)
                oItem.Text = DorvolinResourceManager.ReplaceProductTokens(oItem.Text);
            foreach (MenuItem oChild in oMenu.MenuItems)
                ReplaceProductTokens(oChild);
        }

        private static void ReplaceProductTokens(ToolStripItemCollection oItems)
        {
            foreach (ToolStripItem oItem in oItems)
            {
                oItem.Text = DorvolinResourceManager.ReplaceProductTokens(oItem.Text);
                oItem.ToolTipText = DorvolinResourceManager.ReplaceProductTokens(oItem.ToolTipText);
                if (oItem is ToolStripDropDownItem)
                    ReplaceProductTokens(((ToolStripDropDownItem)oItem).DropDownItems);
            }
        }
    }
}
