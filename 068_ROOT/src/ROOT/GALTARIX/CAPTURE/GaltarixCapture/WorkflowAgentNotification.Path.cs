namespace ROOT.GALTARIX.CAPTURE.GaltarixCapture
{
    public partial class WorkflowAgentNotification
    {
        // The WMI path of the instance whose key property id is keyid.
        private static string ConstructPath(uint keyid)
        {
            return "root\\galtarix\\capture:GaltarixCapture_WorkflowAgentNotification.id=" + keyid.ToString();
        }
    }
}
