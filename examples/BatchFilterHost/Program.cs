using System;
using System.IO;
using System.Windows.Forms;

namespace Galtarix.BatchFilter.Host
{
    /// <summary>
    /// The host's part for the batch filter control: fills its lists as the batch manager would,
    /// loads the criteria XML file given as argument (if any), shows the OK/Cancel/Help layout and
    /// prints the criteria XML on OK (also written back to the file).
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static void Main(string[] args)
        {
            string strFile = args.Length > 0 ? args[0] : null;
            Form oForm = new Form { Text = "Batch filter", Width = 720, Height = 340 };
            BatchFilterControl oControl = new BatchFilterControl { Dock = DockStyle.Fill };
            oForm.Controls.Add(oControl);

            oControl.SetStatusItems(new[] { 1, 2, 4 }, new[] { "Ready", "In progress", "Error" });
            oControl.SetQueueItems(new[] { 1, 2, 3 }, new[] { "Scan", "Validation", "Export" });
            oControl.SetBatchClassNameItems(new[] { "Invoices", "Orders" });
            oControl.SetBatchFieldNameItems(new[] { "Customer" });
            oControl.GetBatchFieldValues += name => oControl.SetBatchFieldValues(new[] { name + " 1", name + " 2" });
            oControl.HelpButtonClicked += id => Console.WriteLine("Help " + id);
            oControl.OKButtonClicked += () =>
            {
                string strXml = oControl.GetFilterCriteriaXML();
                Console.WriteLine(strXml);
                if (strFile != null) File.WriteAllText(strFile, strXml);
                oForm.Close();
            };
            oControl.CancelButtonClicked += oForm.Close;
            oControl.Initialize(strFile != null && File.Exists(strFile) ? File.ReadAllText(strFile) : "", true, true);
            oControl.SetDisplayLayout(2);
            Application.Run(oForm);
        }
    }
}
