/*
 * Declares the dual COM interface for one domain entry: DomainID and SID can only be read, while
 * name, Connected, IsLocal and the Users and Groups collections can be read and set.
 */
using Galtarix.BCDBCom;
using Galtarix.PlatSDK;
using Galtarix.PrivateProfileData;
using Galtarix.VBA.Interop;
using System;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Security.Cryptography;

namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true),
    Guid("14CAEF41-B051-455D-8E51-6CB0EC609770"),
    InterfaceType(ComInterfaceType.InterfaceIsDual)]

    public interface IDomainInfo
    {
        int DomainID
        {
            get;
        }

        string name
        {
            get;
            set;
        }

        string SID
        {
            get;
        }

        bool Connected
        {
            get;
            set;
        }

        IUserInfoColl Users
        {
            get;
            set;
        }

        IGroupInfoColl Groups
        {
            get;
            set;
        }

        bool IsLocal
        {
            get;
            set;
        }

        /// <summary>
        /// oADsPAth is passed by reference, so an implementation can write a new string back to the
        /// caller's variable.
        /// </summary>
        void GetDomainFromADsPath(ref string oADsPAth);
    }
}
