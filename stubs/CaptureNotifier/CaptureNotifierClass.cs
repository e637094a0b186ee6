// Stand-in for the forms-processing engine's CaptureNotifier (COM class CaptureNotifierClass of the
// Notifier type library), compiled into Galtarix.Notifier.Interop in place of its COM import. The
// engine and its workgroup hub are not here: a hub is a folder whose Workflows and Dictionaries
// subfolders hold the workflows and dictionaries, listed by file name. Raises no events.
using System;
using System.IO;

namespace Galtarix.Notifier.Interop
{
	public class CaptureNotifierClass : ICaptureNotifier, CaptureNotifier, _ICaptureNotifierEvents_Event
	{
		private string m_strHub;

		public event _ICaptureNotifierEvents_WorkflowStatusChangedEventHandler WorkflowStatusChanged;
		public event _ICaptureNotifierEvents_ActiveDocLogChangedEventHandler ActiveDocLogChanged;
		public event _ICaptureNotifierEvents_FinishedDocLogChangedEventHandler FinishedDocLogChanged;
		public event _ICaptureNotifierEvents_StationLogChangedEventHandler StationLogChanged;

		public virtual int NotifierInitialize(string hubDir)
		{
			if (string.IsNullOrEmpty(hubDir))
				return (int)CaptureNotifierStatus.NE_HUBNOTSET;
			if (!Directory.Exists(hubDir))
				return (int)CaptureNotifierStatus.NE_INVALIDHUB;
			m_strHub = hubDir;
			return (int)CaptureNotifierStatus.NE_SUCCESS;
		}

		public virtual int NotifierUninitialize()
		{
			m_strHub = null;
			return (int)CaptureNotifierStatus.NE_SUCCESS;
		}

		public virtual int EnumerateWorkflows(out string workflows)
		{
			return ListHubFolder("Workflows", out workflows);
		}

		public virtual int EnumerateDictionaries(out string dictionaryList)
		{
			return ListHubFolder("Dictionaries", out dictionaryList);
		}

		/// <summary>The file names in a folder of the hub, "|" between them.</summary>
		private int ListHubFolder(string strFolder, out string strList)
		{
			strList = "";
			if (m_strHub == null)
				return (int)CaptureNotifierStatus.NE_HUBNOTSET;
			string strPath = Path.Combine(m_strHub, strFolder);
			if (Directory.Exists(strPath))
			{
				string[] astrNames = Array.ConvertAll(Directory.GetFiles(strPath), Path.GetFileName);
				Array.Sort(astrNames, StringComparer.OrdinalIgnoreCase);
				strList = string.Join("|", astrNames);
			}
			return (int)CaptureNotifierStatus.NE_SUCCESS;
		}

		public virtual int EnumerateFontSets(out string fontSets) { throw NotHere(); }
		public virtual int EnumerateActiveStations(out string stationList) { throw NotHere(); }
		public virtual int EnumerateZoneFiles(out string zoneFiles) { throw NotHere(); }
		public virtual int GetWorkflowStatus(string Workflow, out int wfStatus) { throw NotHere(); }
		public virtual int DoesDocExist(string Workflow, string DocName) { throw NotHere(); }
		public virtual int DeleteDocument(string Workflow, string DocName) { throw NotHere(); }
		public virtual int GetActiveLogEntry(int RecordNum, out CaptureDocRecord record) { throw NotHere(); }
		public virtual int GetFinishedLogEntry(int RecordNum, out CaptureDocRecord record) { throw NotHere(); }
		public virtual string GetErrorStrings(string ErrorList) { throw NotHere(); }
		public virtual int GetStationLogEntry(string station, int RecordNum, out CaptureStationRecord record) { throw NotHere(); }

		private static Exception NotHere()
		{
			return new NotSupportedException("The forms-processing engine is not here.");
		}
	}
}
