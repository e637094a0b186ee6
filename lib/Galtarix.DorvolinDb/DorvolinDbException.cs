using System.Runtime.InteropServices;

namespace Galtarix.DorvolinDb
{
    /// <summary>
    /// An error of the database layer. It reaches callers as the COM error the layer raised,
    /// so it is a COMException; ErrorCode is the layer's error number.
    /// </summary>
    public class DorvolinDbException : COMException
    {
        public DorvolinDbException(string strMessage, int nErrorCode) : base(strMessage, nErrorCode)
        {
        }
    }
}
