/*
 * Declares entry points in a native InstUtil.dll; IsServiceRunning reports a named service's
 * running state and writes its display name into the caller's StringBuilder.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace Galtarix.ACSysInfo
{
    class InstUtil
    {
        [DllImport("InstUtil.dll", EntryPoint = "CheckRegistryPermission")]
        public static extern bool CheckRegistryPermission(int nMode, String strRegKey);

        [DllImport("InstUtil.dll", EntryPoint = "IsServiceRunning")]
        public static extern bool IsServiceRunning(String strServiceName,
                                                   StringBuilder sbServiceDisplayName);
    }
}
