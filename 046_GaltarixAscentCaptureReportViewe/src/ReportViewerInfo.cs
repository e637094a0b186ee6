using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Win32;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// The report viewer's settings of the user (HKEY_CURRENT_USER, below the product key, in
	/// "ReportViewer"): the main window, zoom, group tree, the select dialog at start, timing; and
	/// for each report file (by its name, in "ReportViewer\Reports\&lt;file&gt;") the title,
	/// description and date range title read from it, with the file's write time they came from.
	/// </summary>
	internal class ReportViewerInfo
	{
		private const string cm_strKey = AscentInfo.AscentHKLM + @"\ReportViewer";

		private static object Get( string strKey, string strName, object oDefault )
		{
			using( RegistryKey oKey = Registry.CurrentUser.OpenSubKey( strKey ) )
			{
				return oKey == null ? oDefault : oKey.GetValue( strName, oDefault );
			}
		}

		private static void Set( string strKey, string strName, object oValue )
		{
			using( RegistryKey oKey = Registry.CurrentUser.CreateSubKey( strKey ) )
			{
				oKey.SetValue( strName, oValue );
			}
		}

		private static int GetInt( string strName, int nDefault ) { return Convert.ToInt32( Get( cm_strKey, strName, nDefault ) ); }
		private static void SetInt( string strName, int nValue ) { Set( cm_strKey, strName, nValue ); }
		private static bool GetBool( string strName, bool bDefault ) { return GetInt( strName, bDefault ? 1 : 0 ) != 0; }
		private static void SetBool( string strName, bool bValue ) { SetInt( strName, bValue ? 1 : 0 ); }
		private static string ReportKey( string strFileName ) { return cm_strKey + @"\Reports\" + strFileName; }

		public FormWindowState MainWindowState
		{
			get { return ( FormWindowState )GetInt( "MainWindowState", ( int )FormWindowState.Maximized ); }
			set { SetInt( "MainWindowState", ( int )value ); }
		}

		public Size MainWindowSize
		{
			get { return new Size( GetInt( "MainWindowWidth", 800 ), GetInt( "MainWindowHeight", 600 ) ); }
			set { SetInt( "MainWindowWidth", value.Width ); SetInt( "MainWindowHeight", value.Height ); }
		}

		public Point MainWindowLocation
		{
			get { return new Point( GetInt( "MainWindowX", 0 ), GetInt( "MainWindowY", 0 ) ); }
			set { SetInt( "MainWindowX", value.X ); SetInt( "MainWindowY", value.Y ); }
		}

		/// <summary>Zoom in percent, or 1 (page width) or 2 (whole page).</summary>
		public int Zoom
		{
			get { return GetInt( "Zoom", 100 ); }
			set { SetInt( "Zoom", value ); }
		}

		public bool ShowGroup
		{
			get { return GetBool( "ShowGroup", false ); }
			set { SetBool( "ShowGroup", value ); }
		}

		public bool ShowSelectFormAtAppStart
		{
			get { return GetBool( "ShowSelectFormAtAppStart", true ); }
			set { SetBool( "ShowSelectFormAtAppStart", value ); }
		}

		/// <summary>Shows how long the last report or deletion took.</summary>
		public bool ShowTiming
		{
			get { return GetBool( "ShowTiming", false ); }
			set { SetBool( "ShowTiming", value ); }
		}

		public string GetReportTitle( string strFileName ) { return ( string )Get( ReportKey( strFileName ), "Title", "" ); }
		public void SetReportTitle( string strFileName, string strValue ) { Set( ReportKey( strFileName ), "Title", strValue ); }
		public string GetReportDescription( string strFileName ) { return ( string )Get( ReportKey( strFileName ), "Description", "" ); }
		public void SetReportDescription( string strFileName, string strValue ) { Set( ReportKey( strFileName ), "Description", strValue ); }
		public string GetReportDateRangeTitle( string strFileName ) { return ( string )Get( ReportKey( strFileName ), "DateRangeTitle", "" ); }
		public void SetReportDateRangeTitle( string strFileName, string strValue ) { Set( ReportKey( strFileName ), "DateRangeTitle", strValue ); }

		/// <summary>The write time of the report file that the cached values came from; DateTime.MinValue when none.</summary>
		public DateTime GetLastReportCacheUpdate( string strFileName )
		{
			return new DateTime( Convert.ToInt64( Get( ReportKey( strFileName ), "LastUpdate", 0L ) ) );
		}

		public void SetLastReportCacheUpdate( string strFileName, DateTime dtmValue )
		{
			Set( ReportKey( strFileName ), "LastUpdate", dtmValue.Ticks );
		}
	}
}
