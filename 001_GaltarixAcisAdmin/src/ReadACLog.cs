/*
 * Declares a COM-visible admin interface whose methods open dialogs and return an int, a delegate
 * for events that take one object, and two error codes.
 */
using ACLog;
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Acis.Admin {
    /// <summary>
    /// Dual lets COM clients call these members through IDispatch or through the vtable.
    /// </summary>
    [Guid("E872F1DC-27FB-4D20-9BCF-071E58EAEC51"), ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IACISAdminCom {
        int ShowSiteManagerDialog(bool bShowModal);
        int ShowProfilePropertiesDialog(bool bShowModal);
        int ShowRSARemoteDialog(bool bShowModal);
        int ShowBatchStatusSettingDialog(bool bShowModal);
        int ShowCentralSiteProfileDialog(bool bShowModal);
        int ShowCentralSiteManagerDialog();
    }

    public delegate void BatchRoutingCtrlEventHandler(object oObject);

    public enum ErrorEnum {
        Error = 0x13ec,
        FatalError = 0x13ed
    }
}
