using System.Threading;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.SDK.CaptureInfo
{
    /// <summary>The capture installation as a custom module sees it.</summary>
    public static class CaptureInfo
    {
        /// <summary>Gives the thread the product's user-interface culture (the Language setting, else the system's).</summary>
        public static void SetThreadUILanguage(Thread oThread)
        {
            AscentInfo.SetThreadUILanguage(oThread);
        }
    }
}
