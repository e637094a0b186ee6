/*
 * Starts the report viewer. It calls Init and Boost on a COM object and shows a splash screen
 * unless the command line holds -nologo or /nologo. It then fills the main form's report list from
 * the .rpt files in the reports folder, asks the user to log in and runs the main form. The
 * reports folder is inside the language pack folder when one is installed, otherwise beside the
 * executable; with a debugger attached, a culture folder two levels up from the working directory
 * is used. Report titles come from file names, may be replaced through LanguageMap.xml, and have
 * leading digits removed. Exceptions raised while loading and running are shown through
 * ReportViewerRes.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using ACLog;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// The main class that starts the Report Viewer application.
	/// </summary>
	public class ReportViewerMain
	{
		/// <summary>
		/// This value is passed to Init by ref, which is why it is a static field rather than a
		/// constant.
		/// </summary>
		static string sm_strBoostPwd = "<BOOST_PASSWORD>";

		[STAThread]
		static void Main( string[] strArgArray )
		{
            Application.EnableVisualStyles();
            Application.DoEvents();

            AscentInfo.SetThreadUILanguage( Thread.CurrentThread );
            // The switch is matched anywhere in the full command line, ignoring case, so -nologo
            // and /NOLOGO both suppress the splash. strArgArray itself is not read.
            bool bCmdLineNoSplash = System.Text.RegularExpressions.Regex.IsMatch( Environment.CommandLine, @"[-/]nologo", RegexOptions.IgnoreCase );
            Galtarix.ACSBST.IBst oBst = null;
			try
			{
				oBst = new Galtarix.ACSBST.CBstClass();
				oBst.Init( ref sm_strBoostPwd );
				oBst.Boost();

                using( SplashForm frmSplash = new SplashForm() )
                {
                    if( !bCmdLineNoSplash )
                    {
                        // Auto-close is turned off, so the splash stays up until the explicit Hide
                        // below, covering the whole report load.
                        frmSplash.EnableAutoClose = false;
                        frmSplash.Show();
                        Application.DoEvents();
                    }
                    
                    // The main form is created and its report list loaded before login, while the
                    // splash is still showing.
                    using( ReportViewerForm frmMain = new ReportViewerForm() )
                    {
                        LoadReportList( frmMain );
                        using( Galtarix.PFCapture.ProfileCapture oUserProfiles = new Galtarix.PFCapture.ProfileCapture() )
                        {
                            try
                            {
                                // Hide runs whether or not the splash was shown, and it runs
                                // before ValidateUser, so the splash is gone when the login prompt
                                // appears.
                                frmSplash.Hide();
                                if( !ValidateUser( oUserProfiles, frmMain ) )
                                {
                                    // Returning here leaves through the using blocks, which
                                    // dispose the profiles object, the main form and the splash.
                                    // The finally block that cleans up oBst then runs.
                                    return;
                                }
                                Application.Run( frmMain );
                            }
                            catch( System.Runtime.InteropServices.COMException oException )
                            {
                                // Only a "database not installed" COM error is handled here. Any
                                // other COM error goes on to the outer handler, which shows it as
                                // a general application error.
                                if( ReportViewerRes.IsDatabaseNotInstalledError( oException ) )
                                {
                                    ReportViewerRes.ShowDatabaseNotInstalledError( oException );
                                }
                                else
                                {
                                    throw oException;
                                }
                            }
                        }
                    }
                }
			}
			catch( Exception oException )
			{
				ReportViewerRes.ShowApplicationError( oException );
			}
            finally
            {
                // Cleanup runs on every path out of the try, including the early return after a
                // failed login.
                oBst.Cleanup();
                if( System.Runtime.InteropServices.Marshal.IsComObject( oBst ) ) System.Runtime.InteropServices.Marshal.ReleaseComObject( oBst );
            }
		}

        /// <summary>
        /// Loads the list of available reports.
        /// </summary>
        /// <param name="frmMain">The main form.</param>
        static void LoadReportList( ReportViewerForm frmMain )
        {
            string strReportsPath = GetReportsPath();

            DataElement deReportMapFile = new DataElement();
            List<DataElement> deReportItemList = new List<DataElement>();
            string strMapFile = String.Format( @"{0}\LanguageMap.xml", strReportsPath );
            Dictionary<string, string> reportMap = new Dictionary<string, string>();

            // Without the map file, deReportMapFile stays empty, IsNull is true, and titles come
            // straight from the file names.
            if( File.Exists( strMapFile ) )
            {
                deReportMapFile.LoadFromFile( strMapFile, System.Xml.ValidationType.None );
            }

            //If the LanguageMap file exists, load the map structure
            if( !deReportMapFile.IsNull() )
            {
                deReportItemList = deReportMapFile.FindAllChildElementsByName( "Report" );
                foreach( DataElement deItem in deReportItemList )
                {
                    DataElement deEnName = deItem.FindChildElementByName( "EnglishName" );
                    DataElement deNativeName = deItem.FindChildElementByName( "NativeName" );
                    // Keys are English names and values are native names. A repeated EnglishName
                    // makes Add throw; this happens outside the per-file handlers, so it reaches
                    // the general error handler in Main.
                    reportMap.Add( deEnName.ElementText, deNativeName.ElementText );
                }
            }

            foreach( string strFile in Directory.GetFiles( strReportsPath ) )
            {
                // The extension test ignores case, so ".RPT" files are listed too. Other files in
                // the folder are skipped.
                if( strFile.EndsWith( ".rpt", StringComparison.CurrentCultureIgnoreCase ) )
                {
                    //ReportTitle may be overridden by report itself.
                    string strReportTitle = new FileInfo( strFile ).Name;
                    // Drops the four characters of ".rpt", so "03 Batch Totals.rpt" becomes "03
                    // Batch Totals".
                    strReportTitle = strReportTitle.Substring( 0, strReportTitle.Length - 4 );

                    //If we have an alternative name for the report, get it
                    if( reportMap.ContainsKey( strReportTitle ) )
                    {
                        // The lookup uses the file name with its numeric prefix still attached, so
                        // LanguageMap.xml keys must include that prefix. The native name is then
                        // stripped of leading digits as well.
                        strReportTitle = reportMap[strReportTitle];
                    }

                    // Removes leading digits. For "03 Batch Totals", positions 0 and 1 are digits
                    // and position 2 is a space, so Substring(2) gives " Batch Totals" and Trim
                    // gives "Batch Totals". A title made only of digits never reaches the break
                    // and is kept whole.
                    for( int ii = 0; ii < strReportTitle.Length; ii++ )
                    {
                        if( !char.IsNumber( strReportTitle, ii ) )
                        {
                            strReportTitle = strReportTitle.Substring( ii );
                            break;
                        }
                    }
                    strReportTitle = strReportTitle.Trim();

                    try
                    {
                        try
                        {
                            using( ACReport oReport = new ACReport( strFile ) )
                            {
                                frmMain.AddReport( strFile, strReportTitle, oReport.ReportTitle, oReport.Description, oReport.DateRangeTitle );
                            }
                        }
                        catch( IOException oException )
                        {
                            // An IOException whose message names the Crystal Reports forms
                            // assembly is passed to the outer handler and shown. Any other
                            // IOException skips the file without a message.
                            if( oException.Message.IndexOf( "CrystalDecisions.Windows.Forms" ) >= 0 )
                            {
                                throw;
                            }
                        }
                    }
                    catch( Exception oException )
                    {
                        // Errors are shown one file at a time, and the loop goes on to the next
                        // report.
                        ReportViewerRes.ShowLoadReportError( strFile, oException );
                    }
                }
            }
        }

        /// <summary>
        /// Gets the path to the report files, adjusted for the language pack if relevant
        /// </summary>
        /// <returns>Path to the report files</returns>
        static string GetReportsPath()
        {
            string strReportsPath;
            string strCultureInfo = AscentInfo.GetCultureInfoName();
            string strLanguagePackPath = AscentInfo.FindLanguagePackPath( strCultureInfo );

            // If language pack is installed, use it else use the path of executable.
            if( !string.IsNullOrEmpty( strLanguagePackPath ) )
            {
                // For example, ExePath "C:\App" and language pack path "de" give
                // "C:\App\de\Reports".
                strReportsPath = string.Format( @"{0}\{1}\Reports",
                    AscentInfo.ExePath,
                    strLanguagePackPath );
            }
            else
            {
                strReportsPath = string.Format( @"{0}\Reports", AscentInfo.ExePath );
            }

            // With a debugger attached, the relative path is resolved against the current
            // directory, trying the culture's folder first and then "en". If neither exists, the
            // path chosen above is kept.
            if( Debugger.IsAttached )
            {
                string strLocalizedAppPath = string.Format( @"..\..\{0}\Reports", strCultureInfo );

                if( !Directory.Exists( strLocalizedAppPath ) )
                {
                    strLocalizedAppPath = @"..\..\en\Reports";
                }

                if( Directory.Exists( strLocalizedAppPath ) )
                {
                    strReportsPath = Path.GetFullPath( strLocalizedAppPath );
                }
            }

            return strReportsPath;
        }

		/// <summary>
		/// Validates that the user running the program has rights to do so.
		/// </summary>
		/// <param name="oUserProfiles">The User Profiles object.</param>
		/// <param name="frmMain">The main form.</param>
		/// <returns>True if the user is authorized, otherwise false.</returns>
		static bool ValidateUser( Galtarix.PFCapture.ProfileCapture oUserProfiles, ReportViewerForm frmMain )
		{
			// Rights are passed to HasRight as string codes. strRequiredRights is needed to use
			// the viewer at all, while strAdminRights only sets HasAdminRights on the main form.
			const string strRequiredRights = "6";
			const string strAdminRights = "1";

			oUserProfiles.InitProfileCapture();
			// ValidateUser is asked to prompt the user, with no username or password supplied in
			// advance.
			bool bPromptUser = true;
			string strUsername = null;
			string strPassword = null;

            if( oUserProfiles.ValidateUser( bPromptUser, strUsername, strPassword ) )
			{
				if( oUserProfiles.HasRight( Galtarix.PFCapture.TableType.tbPROFILE, strRequiredRights ) )
				{
					frmMain.HasAdminRights = oUserProfiles.HasRight( Galtarix.PFCapture.TableType.tbPROFILE, strAdminRights );
					return true;
				}
				else
				{
					ReportViewerRes.ShowNoRightsError();
				}
			}

			// This is reached both when login fails and when the required right is missing; only
			// the second case shows a message here.
			return false;
		}
	}
}
