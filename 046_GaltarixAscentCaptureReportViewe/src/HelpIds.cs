namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Help topics of the report viewer's date range and find dialogs. They follow the topics
	/// that the main window (56263) and the about box (56256) name, in the order of
	/// <see cref="ReportViewerRes.HelpIDs"/>.
	/// </summary>
	internal enum HelpIds
	{
		ReportParameters = 56259,
		ReportFind = 56260
	}
}
