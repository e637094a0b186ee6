/*
 * Parses command-line switches into hover text, balloon text, balloon title, balloon duration and
 * timer interval, then runs a FormSysTray with them. Each argument starting with - or / is keyed
 * by its second character, and its value is taken from the fourth character on. The exit code
 * gives the outcome: 0 after the form closes, -1 if creating or running it throws, -2 when usage
 * is printed.
 */
using System;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using ACLog;
using CustomDeploySysTray.Properties;

namespace CustomDeploySysTray
{
	static class Program
	{
		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		public static int Main(string[] args)
		{
			string strHoverText = string.Empty;			
			string strBaloonText = string.Empty;
			string strBaloonTile = string.Empty;
			int iBaloonTimeout = 0;
			int iTimerInterval = 0;
			bool bReturnToUsage = false;
			
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			
			foreach (string strParameter in args)
			{
				string strValue = string.Empty;
				// Switches shorter than three characters, such as "-e", carry no value and leave
				// strValue empty; "-t:Hi" yields "Hi".
				if (strParameter.Length >= 3)
				{
					strValue = strParameter.Substring(3);
				}
				// GetParameter upper-cases the key letter, so "-t:" and "/T:" both reach the T
				// case; arguments without a leading - or / give an empty key and match no case.
				switch (GetParameter(strParameter))
				{
					case "t":
					case "T":
						strHoverText = strValue;
						break;
					case "b":
					case "B":
						strBaloonText = strValue;
						break;
					case "c":
					case "C":
						strBaloonTile = strValue;
						break;
					case "d":
					case "D":
						iBaloonTimeout = System.Int32.Parse(strValue);
						break;
					case "i":
					case "I":
						iTimerInterval = System.Int32.Parse(strValue);
						break;
					case "E":
					case "e":
						bReturnToUsage = true;
						break;
				}
			}
			// -e replaces any texts given by switches with the stored resource strings, wherever
			// it appears among the arguments.
			if (bReturnToUsage)
			{
				strHoverText	= Resources.HoverOverText;
				strBaloonText	= Resources.UpdateReadyText;
				strBaloonTile	= Resources.BaloonTitle;
			}			
			// All three texts must be non-empty; duration and interval may stay 0.
			if ((strHoverText.Length > 0) && (strBaloonText.Length > 0) && (strBaloonTile.Length > 0))
			{
				try
				{
					FormSysTray newSysTray = new FormSysTray(strHoverText, strBaloonText, strBaloonTile, iBaloonTimeout, iTimerInterval);
					Application.Run(newSysTray);
				}
				catch (Exception e)
				{
					Console.WriteLine(e.Message);
					return -1;
				}
				return 0;
			}
			else
			{
				DisplayUsage();
				return -2;
			}
		}
		
		private static void DisplayUsage()
		{
			string strUsage2 = string.Format("{0} {1}", "CustomDeploySystray.exe -t:\"Text\" -b:\"Baloon Text\" -c:\"Title\"","-d:Duration in ms");
			string strUsage3 = string.Format("{0} {1}", "CustomDeploySystray.exe -t:\"Text\" -b:\"Baloon Text\" -c:\"Title\"","-i:Interval in ms");
			string strUsage4 = string.Format("{0} {1} {2}","CustomDeploySystray.exe -t:\"Text\" -b:\"Baloon Text\" -c:\"Title\"", "-d:Duration in ms", "-i:Interval in ms");			
			string strUsage = string.Format("Usage:\n 1. {0}\n 2. {1}\n 3. {2}\n 4. {3}", "CustomDeploySystray.exe -t:\"Text\" -b:\"Baloon Text\" -c:\"Title\"", strUsage2, strUsage3, strUsage4);
			Console.WriteLine(strUsage);
		}
		
		
		private static string GetParameter(string strParameter)
		{
			string strCurParameter = "";

			// Only the first character is tested; the key is the single character right after it.
			if (Regex.IsMatch(strParameter, @"^[/-].*", RegexOptions.IgnoreCase))
			{
				strCurParameter = strParameter.Substring(1, 1).ToUpperInvariant();
			}
			return strCurParameter;
		}
	}
}
