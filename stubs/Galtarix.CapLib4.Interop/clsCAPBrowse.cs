// Stand-in for the capture library (COM CapLib4) of the PDF release: its folder browser
// (clsCAPBrowse), here the framework's folder dialog over the owner window, and the image formats
// the PDF engine takes (CAP_IMAGE_FORMAT), which the setup only carries.
using System;
using System.Windows.Forms;

namespace Galtarix.CapLib4.Interop
{
    public enum CAP_IMAGE_FORMAT
    {
    }

    public class clsCAPBrowse
    {
        /// <summary>The window handle of the dialog's owner.</summary>
        public int Owner { get; set; }

        /// <summary>Whether the user may type the folder.</summary>
        public bool EditBox { get; set; }

        public string Title { get; set; }

        /// <summary>The folder chosen; empty when the user cancelled.</summary>
        public string Path { get; set; }

        public void Browse()
        {
            using (FolderBrowserDialog oDialog = new FolderBrowserDialog { Description = Title })
                Path = oDialog.ShowDialog(Control.FromHandle(new IntPtr(Owner))) == DialogResult.OK ? oDialog.SelectedPath : "";
        }
    }
}
