using System;
using System.Collections.Generic;

namespace Galtarix.PrivateProfileData
{
    /// <summary>A user profile: a row of the Profile table with IsGroup = 0.</summary>
    public class UserInfo
    {
        public int PrimaryKey { get; set; }
        public string UserID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        /// <summary>The stored (salted, hashed) password when read from the database; the plain one when given to AddUser.</summary>
        public string UserPwd { get; set; }
        public bool IsReadOnly { get; set; }
        public bool Linked { get; set; }
        public int DomainID { get; set; }
        public DomainInfo Domain { get; internal set; }
        public string SID { get; set; }
        /// <summary>False for a linked account that its domain no longer knows.</summary>
        public bool Connected { get; internal set; } = true;
        public string LinkType { get { return Linked ? "Domain" : "Local"; } }
        public bool IsTemp { get; internal set; }
        public string UniqueID { get { return Linked && !string.IsNullOrEmpty(SID) ? SID : UserID; } }
        internal bool m_bAdmin;

        /// <summary>True when the user holds the Administration right (directly or through a group).</summary>
        public bool IsAdminUser() { return m_bAdmin; }
    }

    /// <summary>A group profile: a row of the Profile table with IsGroup = 1.</summary>
    public class GroupInfo
    {
        internal const int EveryOne = 2, None = 3;
        public int PrimaryKey { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public bool IsReadOnly { get; set; }
        public bool Linked { get; set; }
        public int DomainID { get; set; }
        public DomainInfo Domain { get; internal set; }
        public string SID { get; set; }
        public bool Connected { get; internal set; } = true;
        public string LinkType { get { return Linked ? "Domain" : "Local"; } }
        public string UniqueID { get { return Linked && !string.IsNullOrEmpty(SID) ? SID : Name; } }
        internal int m_nSpecial;

        /// <summary>Every user is a member of the Everyone group.</summary>
        public bool IsEveryOneGroup() { return m_nSpecial == EveryOne; }
        /// <summary>The None group stands for "no default group".</summary>
        public bool IsNoneGroup() { return m_nSpecial == None; }
    }

    /// <summary>A domain whose accounts profiles are linked to; domain 0 is this machine.</summary>
    public class DomainInfo
    {
        public int DomainID { get; internal set; }
        public string Name { get; set; }
        public string SID { get; internal set; }
        public bool Connected { get; set; }
        public bool IsLocal { get; set; }
        public UserInfoColl Users { get; internal set; } = new UserInfoColl();
        public GroupInfoColl Groups { get; internal set; } = new GroupInfoColl();
    }

    /// <summary>An item that rights are given on: a row of ProfileRightItem for one table type.</summary>
    public class RightItem
    {
        public string RightID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public bool Deleted { get; set; }
    }

    public class RightItemColl : List<RightItem> { }

    /// <summary>Users keyed by UniqueID, case-insensitive, in key order.</summary>
    public class UserInfoColl : SortedList<string, UserInfo>
    {
        public UserInfoColl() : base(StringComparer.OrdinalIgnoreCase) { }

        public UserInfo Add(int lKey, string strUserID, string sName, string sDesc, string Pwd, bool bRdOnly, bool bLinked, int lDomainID, string strSID)
        {
            UserInfo o = new UserInfo { PrimaryKey = lKey, UserID = strUserID, Name = sName, Description = sDesc, UserPwd = Pwd, IsReadOnly = bRdOnly, Linked = bLinked, DomainID = lDomainID, SID = strSID };
            Add(o.UniqueID, o);
            return o;
        }
    }

    /// <summary>Groups keyed by UniqueID, case-insensitive, in key order.</summary>
    public class GroupInfoColl : SortedList<string, GroupInfo>
    {
        public GroupInfoColl() : base(StringComparer.OrdinalIgnoreCase) { }

        public GroupInfo Add(int lKey, string sName, string sDesc, bool bRdOnly, bool bLinked, int lDomainID, string strSID)
        {
            GroupInfo o = new GroupInfo { PrimaryKey = lKey, Name = sName, Description = sDesc, IsReadOnly = bRdOnly, Linked = bLinked, DomainID = lDomainID, SID = strSID };
            Add(o.UniqueID, o);
            return o;
        }
    }

    /// <summary>Domains keyed by name.</summary>
    public class DomainInfoColl : SortedList<string, DomainInfo>
    {
        public DomainInfoColl() : base(StringComparer.OrdinalIgnoreCase) { }

        public DomainInfo AddDomainRow(ref Galtarix.BCDBCom.DomainRow oDomainRow)
        {
            DomainInfo o = new DomainInfo { DomainID = oDomainRow.DomainID, Name = oDomainRow.Name, SID = oDomainRow.SID, IsLocal = oDomainRow.IsLocal, Connected = oDomainRow.IsLocal };
            return AddDomainInfo(ref o);
        }

        public DomainInfo AddNetDomain(ref Galtarix.PlatSDK.INetDomain oNetDomain)
        {
            DomainInfo o = new DomainInfo { Name = oNetDomain.Name, SID = oNetDomain.SID, Connected = true };
            return AddDomainInfo(ref o);
        }

        public DomainInfo AddDomainInfo(ref DomainInfo oDomainInfo)
        {
            Add(oDomainInfo.Name, oDomainInfo);
            return oDomainInfo;
        }
    }
}

namespace Galtarix.BCDBCom
{
    /// <summary>A row of the admin database's ProfileDomain table.</summary>
    public class DomainRow
    {
        public int DomainID { get; set; }
        public string Name { get; set; }
        public string SID { get; set; }
        public bool IsLocal { get; set; }
    }
}
