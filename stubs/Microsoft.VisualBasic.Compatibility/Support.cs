// Stand-in for Visual Basic 6's compatibility library (see ListBoxItem.cs): the module of its
// helper functions, which Visual Basic code calls as VB6.<name>.
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace Microsoft.VisualBasic.Compatibility.VB6
{
    [StandardModule]
    public static class Support
    {
        /// <summary>The text that a list box shows for its item at that index.</summary>
        public static string GetItemString(ListBox lst, int nIndex)
        {
            return lst.GetItemText(lst.Items[nIndex]);
        }
    }
}
