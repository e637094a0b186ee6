// Stand-in for the scanner driver's profile notifier (COM class ProfNotifyClass of VRSInfo),
// compiled into Galtarix.VrsInfo in place of its COM import: while reporting is on, it raises
// ProfileModified each time the driver (VRSInfoClass) saves a profile in this process.
using System.Collections.Generic;

namespace Galtarix.VrsInfo
{
    public class ProfNotifyClass : IProfNotify, ProfNotify, _IProfNotifyEvents_Event
    {
        private static readonly List<ProfNotifyClass> sm_oReporting = new List<ProfNotifyClass>();

        public event _IProfNotifyEvents_ProfileModifiedEventHandler ProfileModified;

        public virtual void ReportProfileModified(int bReport)
        {
            lock (sm_oReporting)
            {
                sm_oReporting.Remove(this);
                if (bReport != 0)
                    sm_oReporting.Add(this);
            }
        }

        /// <summary>The event passes the first byte of the profile's path, as the driver does.</summary>
        internal static void RaiseProfileModified(string strPath)
        {
            ProfNotifyClass[] aoReporting;
            lock (sm_oReporting)
                aoReporting = sm_oReporting.ToArray();
            foreach (ProfNotifyClass oNotify in aoReporting)
            {
                sbyte svPath = (sbyte)strPath[0];
                _IProfNotifyEvents_ProfileModifiedEventHandler oHandler = oNotify.ProfileModified;
                if (oHandler != null)
                    oHandler(ref svPath);
            }
        }
    }
}
