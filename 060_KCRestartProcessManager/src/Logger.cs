/*
 * Writes messages to a log file through a trace listener over a file stream, and can echo each one
 * to the console. EnableLogging closes any earlier stream and listener before opening the file
 * again. WriteLine sends each message to whichever outputs are set up. CloseLogging releases both
 * objects and sets them to null, so later WriteLine calls reach only the console, if it is
 * enabled.
 */
using System;
using System.IO;
using System.Diagnostics;

namespace KCRestartProcessManager
{
	class Logger
	{
		private string m_strLogFilePath = null;
		private bool m_bIncludeConsole = false;
		private System.IO.FileStream m_oFSTraceLog = null;
		private TextWriterTraceListener m_oLogListener = null;
	
		//----------------------------------------------------------------
		public void EnableLogging( string strLogFilePath, bool bIncludeConsole, bool bSimpleLogging )
		{
			m_bIncludeConsole = bIncludeConsole;
			m_strLogFilePath = strLogFilePath;
			// Closing first releases a file left open by an earlier call, so enabling logging
			// twice does not keep the old stream.
			CloseLogging();
			// Simple logging appends to an existing file, while FileMode.Create truncates it.
			m_oFSTraceLog = new System.IO.FileStream( m_strLogFilePath,  (bSimpleLogging ? FileMode.Append : FileMode.Create));
			m_oLogListener = new TextWriterTraceListener(m_oFSTraceLog);
			if ( bSimpleLogging )
			{
				string strStart = string.Format( Properties.Resources.IDS_LogStartEntry, DateTime.Now.ToShortDateString(),
					DateTime.Now.ToLongTimeString() );
				WriteLine(" ");
				WriteLine( strStart );
			}
		}	//	EnableLogging
		
		//----------------------------------------------------------------
		public void WriteLine( string strMsg )
		{
			// Before EnableLogging, or after CloseLogging, the listener is null and the file write
			// is skipped.
			if (m_oLogListener != null)
			{
				m_oLogListener.WriteLine(strMsg);
				// Flushing after each message keeps the file current even if CloseLogging is never
				// called.
				m_oLogListener.Flush();
			}
			if (m_bIncludeConsole)
				Console.Out.WriteLine(strMsg);
		}	//	WriteLine
		
		//----------------------------------------------------------------
		public void CloseLogging()
		{
			if (m_oLogListener != null)
			{
				m_oLogListener.Close();
				m_oLogListener.Dispose();
				m_oLogListener = null;
			}
			if (m_oFSTraceLog!= null)
			{
				m_oFSTraceLog.Dispose();
				m_oFSTraceLog = null;
			}
		}	//	CloseLogging
	}
}
