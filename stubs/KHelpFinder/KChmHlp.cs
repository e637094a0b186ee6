// Stand-in for the suite's compiled-help finder, the COM class KChmHlp of Galtarix.KHelpFinder,
// which opens a topic of a .chm help file. No compiled help is here: the stand-in records what
// was asked and shows a plain message naming the topic.
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Galtarix.KHelpFinder
{
    [ComImport, Guid("5B1E7C52-3E0A-4C1D-9A57-0C2F4B7D61A3"), CoClass(typeof(KChmHlpClass))]
    public interface KChmHlp
    {
        void ShowHelp(string strHelpFile, int nHelpId);
    }

    public class KChmHlpClass : KChmHlp
    {
        /// <summary>Each topic asked for, as "file#id", in order.</summary>
        public static readonly List<string> Asked = new List<string>();

        public void ShowHelp(string strHelpFile, int nHelpId)
        {
            Asked.Add(strHelpFile + "#" + nHelpId);
            MessageBox.Show("Help topic " + nHelpId + "\n" + strHelpFile, "Help");
        }
    }
}
