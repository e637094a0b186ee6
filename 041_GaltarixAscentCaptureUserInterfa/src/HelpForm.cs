using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Galtarix.KHelpFinder;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// A form that knows its help topic: F1 and <see cref="ShowHelp"/> open it.
	/// </summary>
	public class HelpForm : System.Windows.Forms.Form
	{
		private readonly int m_nHelpId;

		public HelpForm( int nHelpId )
		{
			m_nHelpId = nHelpId;
		}

		/// <summary>
		/// F1 opens the form's topic.
		/// </summary>
		protected override bool ProcessCmdKey( ref Message msg, Keys keyData )
		{
			if( keyData == Keys.F1 )
			{
				ShowHelp();
				return true;
			}
			return base.ProcessCmdKey( ref msg, keyData );
		}

		/// <summary>
		/// The help file sits beside the entry assembly and carries its name with ".chm". Under a
		/// host that is no managed program, the form's own assembly stands for the entry assembly.
		/// </summary>
		public void ShowHelp()
		{
			Assembly oEntry = Assembly.GetEntryAssembly() ?? GetType().Assembly;
			string strHelpFile = Path.Combine( Path.GetDirectoryName( oEntry.Location ), oEntry.GetName().Name + ".chm" );
			KChmHlp oHelp = new KChmHlp();
			oHelp.ShowHelp( strHelpFile, m_nHelpId );
		}
	}
}
