using Galtarix.VrsInfo;

namespace Galtarix.AscentCapture.ScanSource
{
    // The scanner driver's profile notifications: while connected, a profile that the driver
    // modifies and saves marks this source's profiles as changed locally (OnVRSProfileModified).
    public partial class ScanSource
    {
        public void ConnectVRSProfileNotify()
        {
            if (m_oVRSProfNotify != null)
                return;
            m_oVRSProfNotify = new ProfNotifyClass();
            m_oVRSProfNotify.ProfileModified += OnVRSProfileModified;
            m_oVRSProfNotify.ReportProfileModified(1);
        }

        public void DisconnectVRSProfileNotify()
        {
            if (m_oVRSProfNotify == null)
                return;
            m_oVRSProfNotify.ReportProfileModified(0);
            m_oVRSProfNotify.ProfileModified -= OnVRSProfileModified;
            m_oVRSProfNotify = null;
        }
    }
}
