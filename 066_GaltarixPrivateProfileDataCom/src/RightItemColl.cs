/*
 * Wraps Galtarix.PrivateProfileData objects in COM-visible classes that scripts can create by
 * ProgId. Each class holds one private reference to an underlying object, either made by the
 * parameterless constructor or passed in by another wrapper, and forwards its members to it.
 * Object-typed properties take COM Variants and cast them on set. The collection classes turn
 * 1-based COM positions, and in two cases string keys, into lookups on the wrapped collection.
 * ProfileData is the main entry point: it wraps every record and collection it returns, and it
 * unwraps incoming interfaces through the internal UnderlyingObject, so those arguments must be
 * this assembly's own classes.
 */
using Galtarix.BCDBCom;
using Galtarix.PlatSDK;
using Galtarix.PrivateProfileData;
using Galtarix.VBA.Interop;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Security.Cryptography;

namespace Galtarix.PrivateProfileDataCom
{
    /// <summary>
    /// With ClassInterfaceType.None, COM gets no generated class interface, so clients reach this
    /// object only through IRightItemColl; the ProgId lets them create it by name.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("8EA76FD2-F0E2-49DF-9FAB-41801447FE1D"),
    ProgId("PrPFData.RightItemColl")]

    public class RightItemColl : IRightItemColl
    {
        /// <summary>
        /// The wrapped collection; every member reads or changes it, and no code here assigns it
        /// again after construction.
        /// </summary>
        private Galtarix.PrivateProfileData.RightItemColl collection;

        /// <summary>
        /// Used when COM creates the object by ProgId; starts from a newly constructed underlying
        /// collection.
        /// </summary>
        public RightItemColl()
        {
            collection = new Galtarix.PrivateProfileData.RightItemColl();
        }

        /// <summary>
        /// Stores the given collection without a null check, so a null argument shows up later as a
        /// NullReferenceException on first use.
        /// </summary>
        public RightItemColl(Galtarix.PrivateProfileData.RightItemColl collection)
        {
            this.collection = collection;
        }

        public short Count
        {
            get
            {
                // Narrowed to short for the COM signature; in an unchecked context a count above
                // 32767 wraps to a negative number.
                return (short)collection.Count;
            }
        }

        /// <summary>
        /// Positions are 1-based as COM collections expect: Item(1) returns collection[0]. Each
        /// call builds a new RightItem wrapper, so two calls with the same index give two different
        /// wrapper objects.
        /// </summary>
        public object Item(short Index)
        {
            // Negative positions and positions greater than Count throw before the zero-based
            // lookup below.
            if (0 > Index || collection.Count < Index)
            {
                throw new ArgumentOutOfRangeException("Index");
            }
            return new RightItem(collection[Index - 1]);
        }

        /// <summary>
        /// Uses the same 1-based position as Item, so Remove(2) calls RemoveAt(1); the object
        /// return is always null.
        /// </summary>
        public object Remove(short Index)
        {
            if (0 > Index || collection.Count < Index)
            {
                throw new ArgumentOutOfRangeException("Index");
            }
            collection.RemoveAt(Index - 1);
            return null;
        }
    }

    /// <summary>
    /// Same COM registration pattern as RightItemColl. Wraps one group record; object-typed
    /// properties take Variants from late-bound callers, and the setters cast them to the concrete
    /// type.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("26809EA8-6A4D-42C8-A6D6-BB09DFA3B300"),
    ProgId("PrPFData.GroupInfo")]
    public class GroupInfo : IGroupInfo
    {
        private Galtarix.PrivateProfileData.GroupInfo groupInfo;

        public GroupInfo()
        {
            groupInfo = new Galtarix.PrivateProfileData.GroupInfo();
        }

        public GroupInfo(Galtarix.PrivateProfileData.GroupInfo groupInfo)
        {
            this.groupInfo = groupInfo;
        }

        /// <summary>
        /// Internal, so only this assembly sees it; ProfileData.LinkGroup uses it to get back the
        /// wrapped record from an IGroupInfo it receives.
        /// </summary>
        internal Galtarix.PrivateProfileData.GroupInfo UnderlyingObject
        {
            get { return groupInfo; }
        }

        public bool IsEveryOneGroup()
        {
            return groupInfo.IsEveryOneGroup();
        }

        public bool IsNoneGroup()
        {
            return groupInfo.IsNoneGroup();
        }

        /// <summary>
        /// The setter unboxes to int, so the value must arrive boxed as exactly int: a boxed short
        /// or double throws InvalidCastException, and null throws NullReferenceException.
        /// </summary>
        public object ProfilePrimaryKey
        {
            get
            {
                return groupInfo.PrimaryKey;
            }

            set
            {
                groupInfo.PrimaryKey = (int)value;
            }
        }

        /// <summary>
        /// The setter does a reference cast to string: null passes through as null, and any
        /// non-string value throws InvalidCastException.
        /// </summary>
        public object name
        {
            get
            {
                return groupInfo.Name;
            }

            set
            {
                groupInfo.Name = (string)value;
            }
        }

        public object Description
        {
            get
            {
                return groupInfo.Description;
            }

            set
            {
                groupInfo.Description = (string)value;
            }
        }

        /// <summary>
        /// Exposed as ReadOnly but backed by IsReadOnly; the setter needs a boxed bool, and null
        /// throws NullReferenceException on unbox.
        /// </summary>
        public object ReadOnly
        {
            get
            {
                return groupInfo.IsReadOnly;
            }

            set
            {
                groupInfo.IsReadOnly = (bool)value;
            }
        }

        public bool Linked
        {
            get
            {
                return groupInfo.Linked;
            }

            set
            {
                groupInfo.Linked = value;
            }
        }

        public int DomainID
        {
            get
            {
                return groupInfo.DomainID;
            }

            set
            {
                groupInfo.DomainID = value;
            }
        }

        public IDomainInfo Domain
        {
            get
            {
                // Each read wraps the group's Domain in a new DomainInfo.
                return new DomainInfo(groupInfo.Domain);
            }

            set
            {
                throw new NotImplementedException();
            }
        }

        public string SID
        {
            get
            {
                return groupInfo.SID;
            }

            set
            {
                groupInfo.SID = value;
            }
        }

        /// <summary>
        /// Connected, LinkType and UniqueID have only getters at this layer, so COM callers cannot
        /// change them through a group.
        /// </summary>
        public bool Connected
        {
            get
            {
                return groupInfo.Connected;
            }
        }

        public string LinkType
        {
            get
            {
                return groupInfo.LinkType;
            }
        }

        public string UniqueID
        {
            get
            {
                return groupInfo.UniqueID;
            }
        }
    }

    /// <summary>
    /// Wraps a user collection that can be read by string key or by 1-based position;
    /// UnderlyingObject lets ProfileData hand a wrapped collection back to the data layer.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("D3AE96FB-068B-43A6-A12B-1200A6425851"),
    ProgId("PrPFData.UserInfoColl")]
    public class UserInfoColl : IUserInfoColl
    {
        private Galtarix.PrivateProfileData.UserInfoColl collection;

        public UserInfoColl()
        {
            collection = new Galtarix.PrivateProfileData.UserInfoColl();
        }

        public UserInfoColl(Galtarix.PrivateProfileData.UserInfoColl collection)
        {
            this.collection = collection;
        }

        /// <summary>
        /// Read by ProfileData.UpdateLinkedUsers to unwrap a collection passed in from COM.
        /// </summary>
        internal Galtarix.PrivateProfileData.UserInfoColl UnderlyingObject
        {
            get { return collection; }
        }

        public short Count
        {
            get
            {
                // Narrowed to short the same way as RightItemColl.Count.
                return (short)collection.Count;
            }
        }

        /// <summary>
        /// The runtime type of Index picks the lookup: a string is a key, and anything else is
        /// unboxed to int as a 1-based position. For example, this[3] returns Values[2]. A number
        /// boxed as short or double throws InvalidCastException during the unbox, and a null Index
        /// fails the string test and then throws NullReferenceException.
        /// </summary>
        public object this[object Index]
        {
            get
            {
                if (Index is string)
                {
                    // A missing key throws ArgumentOutOfRangeException naming Index, checked
                    // before the keyed lookup.
                    if (!collection.ContainsKey((string)Index))
                    {
                        throw new ArgumentOutOfRangeException("Index");
                    }
                    return new UserInfo(collection[(string)Index]);
                }
                else
                {
                    if (0 > (int)Index || collection.Count < (int)Index)
                    {
                        throw new ArgumentOutOfRangeException("Index");
                    }
                    // Positional access goes through Values, so a position follows the order in
                    // which the underlying collection lists its values.
                    return new UserInfo(collection.Values[(int)Index - 1]);
                }
            }
        }

        /// <summary>
        /// Passes every field to the underlying Add and wraps the element it returns; this layer
        /// validates nothing.
        /// </summary>
        public object Add(int lKey, string strUserID, string sName, string sDesc, string Pwd, bool bRdOnly, bool bLinked, int lDomainID, string strSID)
        {

            return new UserInfo(collection.Add(lKey, strUserID, sName, sDesc, Pwd, bRdOnly, bLinked, lDomainID, strSID));

        }

        /// <summary>
        /// Removal takes only a numeric position, not a key; Remove(1) deletes the first element,
        /// and the result is always null.
        /// </summary>
        public object Remove(short Index)
        {
            if (0 > Index || collection.Count < Index)
            {
                throw new ArgumentOutOfRangeException("Index");
            }
            collection.RemoveAt(Index - 1);
            return null;
        }
    }

    /// <summary>
    /// Group counterpart of UserInfoColl, with the same key-or-position indexer, 1-based removal
    /// and UnderlyingObject access; its Add takes no user ID or password.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("76CA57AC-3960-4AEC-8632-710AEB260753"),
    ProgId("PrPFData.GroupInfoColl")]
    public class GroupInfoColl : IGroupInfoColl
    {
        private Galtarix.PrivateProfileData.GroupInfoColl collection;

        public GroupInfoColl()
        {
            collection = new Galtarix.PrivateProfileData.GroupInfoColl();
        }

        public GroupInfoColl(Galtarix.PrivateProfileData.GroupInfoColl collection)
        {
            this.collection = collection;
        }

        internal Galtarix.PrivateProfileData.GroupInfoColl UnderlyingObject
        {
            get { return collection; }
        }

        public short Count
        {
            get
            {
                return (short)collection.Count;
            }
        }

        /// <summary>
        /// Same dispatch as the UserInfoColl indexer, with each hit wrapped in a GroupInfo.
        /// </summary>
        public object this[object Index]
        {
            get
            {
                if (Index is string)
                {
                    if (!collection.ContainsKey((string)Index))
                    {
                        throw new ArgumentOutOfRangeException("Index");
                    }
                    return new GroupInfo(collection[(string)Index]);
                }
                else
                {
                    if (0 > (int)Index || collection.Count < (int)Index)
                    {
                        throw new ArgumentOutOfRangeException("Index");
                    }
                    return new GroupInfo(collection.Values[(int)Index - 1]);
                }
            }
        }

        /// <summary>
        /// Forwards to the underlying Add and wraps the returned group.
        /// </summary>
        public object Add(int lKey, string sName, string sDesc, bool bRdOnly, bool bLinked, int lDomainID, string strSID)
        {
            return new GroupInfo(collection.Add(lKey, sName, sDesc, bRdOnly, bLinked, lDomainID, strSID));
        }

        /// <summary>
        /// Removal by 1-based position only, as in UserInfoColl; the result is always null.
        /// </summary>
        public object Remove(short Index)
        {
            if (0 > Index || collection.Count < Index)
            {
                throw new ArgumentOutOfRangeException("Index");
            }
            collection.RemoveAt(Index - 1);
            return null;
        }
    }

    /// <summary>
    /// Wraps one domain and exposes its users and groups as collections wrapped again on each read.
    /// Objects passed to DomainInfoColl.AddDomainInfo or ProfileData.GetLinkedGroupColl must be
    /// this class, because those methods unwrap through UnderlyingObject.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("28F75803-7011-4E7A-9C0E-7E222C4EB8FD"),
    ProgId("PrPFData.DomainInfo")]

    public class DomainInfo : IDomainInfo
    {
        private Galtarix.PrivateProfileData.DomainInfo domainInfo;

        public DomainInfo()
        {
            domainInfo = new Galtarix.PrivateProfileData.DomainInfo();
        }

        public DomainInfo(Galtarix.PrivateProfileData.DomainInfo domainInfo)
        {
            this.domainInfo = domainInfo;
        }

        internal Galtarix.PrivateProfileData.DomainInfo UnderlyingObject
        {
            get { return domainInfo; }
        }

        /// <summary>
        /// DomainID and SID have no setters at this layer, so COM callers can only read them.
        /// </summary>
        public int DomainID
        {
            get { return domainInfo.DomainID; }
        }

        public string name
        {
            get
            {
                return domainInfo.Name;
            }
            set
            {
                domainInfo.Name = value;
            }
        }

        public string SID
        {
            get
            {
                return domainInfo.SID;
            }
        }

        public bool Connected
        {
            get
            {
                return domainInfo.Connected;
            }
            set
            {
                domainInfo.Connected = value;
            }
        }

        public IUserInfoColl Users
        {
            get
            {
                // Each read wraps domainInfo.Users in a new UserInfoColl, so repeated reads give
                // separate wrapper objects.
                return new UserInfoColl(domainInfo.Users);
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public IGroupInfoColl Groups
        {
            get
            {
                // Each read wraps domainInfo.Groups in a new GroupInfoColl.
                return new GroupInfoColl(domainInfo.Groups);
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public bool IsLocal
        {
            get
            {
                return domainInfo.IsLocal;
            }
            set
            {
                domainInfo.IsLocal = value;
            }
        }

        public void GetDomainFromADsPath(ref string oADsPAth)
        {
            throw new NotImplementedException();
        }
    }

    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("FF2AA260-28E0-4126-8E85-4F4B98F3AD9C"),
    ProgId("PrPFData.ProfilesInit")]

    public class ProfilesInit : IProfilesInit
    {
        public void InitProfileData()
        {
            throw new NotImplementedException("This public function has been removed");
        }

        public void InitRightTableTypes(ref int lTableType, ref string sName, ref string sPrimaryCol, ref string sNameCol, ref string sDescCol, ref string sDeletedCol)
        {
            throw new NotImplementedException("This public function has been removed");
        }

        public bool HadInitialized()
        {
            throw new NotImplementedException("This public function has been removed");
        }

        public void InitRightsTable(ref int lRightID, ref string sName, ref string sDesc)
        {
            throw new NotImplementedException("This public function has been removed");
        }

        public void InitAdminRights(ref int lTableType)
        {
            throw new NotImplementedException("This public function has been removed");
        }

        public void InitEveryOneRights(ref int lTableType)
        {
            throw new NotImplementedException("This public function has been removed");
        }

        public void DefaultEveryOneGroupToTable(ref int lTableType)
        {
            throw new NotImplementedException("This public function has been removed");
        }

        public void InitProfiles()
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }

    /// <summary>
    /// Wraps one right entry. All four properties are object-typed: RightID, name and Description
    /// need strings (null allowed), and Deleted needs a boxed bool.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("6BDB6F57-2A0B-4C94-9DB6-7FC51BE53773"),
    ProgId("PrPFData.RightItem")]

    public class RightItem : IRightItem
    {
        private Galtarix.PrivateProfileData.RightItem rightItem;

        public RightItem()
        {
            rightItem = new Galtarix.PrivateProfileData.RightItem();
        }

        public RightItem(Galtarix.PrivateProfileData.RightItem rightItem)
        {
            this.rightItem = rightItem;
        }

        public object RightID
        {
            get
            {
                return rightItem.RightID;
            }

            set
            {
                rightItem.RightID = (string)value;
            }
        }

        public object name
        {
            get
            {
                return rightItem.Name;
            }

            set
            {
                rightItem.Name = (string)value;
            }
        }

        public object Description
        {
            get
            {
                return rightItem.Description;
            }

            set
            {
                rightItem.Description = (string)value;
            }
        }

        public object Deleted
        {
            get
            {
                return rightItem.Deleted;
            }

            set
            {
                rightItem.Deleted = (bool)value;
            }
        }
    }

    /// <summary>
    /// Domain collection that takes a string key or a 1-based position for both lookup and removal;
    /// its add methods accept a data row, a network domain or an existing wrapper.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("BA1A85F2-D746-4F47-BDAE-B686172CC621"),
    ProgId("PrPFData.DomainInfoColl")]

    public class DomainInfoColl : IDomainInfoColl
    {
        private Galtarix.PrivateProfileData.DomainInfoColl collection;

        public DomainInfoColl()
        {
            collection = new Galtarix.PrivateProfileData.DomainInfoColl();
        }

        public DomainInfoColl(Galtarix.PrivateProfileData.DomainInfoColl collection)
        {
            this.collection = collection;
        }

        public short Count
        {
            get
            {
                // Narrowed to short like the other Count properties.
                return (short)collection.Count;
            }
        }

        /// <summary>
        /// Dispatches on the index type like the user and group indexers, with the same rules for
        /// strings, unboxed ints and bounds.
        /// </summary>
        public object this[object varIndex]
        {
            get
            {
                if (varIndex is string)
                {
                    if (!collection.ContainsKey((string)varIndex))
                    {
                        throw new ArgumentOutOfRangeException("varIndex");
                    }
                    // A hit is returned as the stored element itself, not wrapped in DomainInfo.
                    return collection[(string)varIndex];
                }
                else
                {
                    if (0 > (int)varIndex || collection.Count < (int)varIndex)
                    {
                        throw new ArgumentOutOfRangeException("varIndex");
                    }
                    return collection.Values[(int)varIndex - 1];
                }
            }
        }

        /// <summary>
        /// The row goes on by reference, so if the underlying AddDomainRow reassigns it, the COM
        /// caller's variable sees the change; the returned domain is wrapped.
        /// </summary>
        public object AddDomainRow(ref DomainRow oDomainRow)
        {
            return new DomainInfo(collection.AddDomainRow(ref oDomainRow));
        }

        /// <summary>
        /// Same by-reference pass-through for a network domain, with the result wrapped in
        /// DomainInfo.
        /// </summary>
        public object AddNetDomain(ref INetDomain oNetDomain)
        {
            return new DomainInfo(collection.AddNetDomain(ref oNetDomain));
        }

        public void AddDomainInfo(IDomainInfo oDomainInfo)
        {
            // oDomainInfo must be this assembly's DomainInfo: any other IDomainInfo implementation
            // throws InvalidCastException, and null throws NullReferenceException at
            // UnderlyingObject.
            Galtarix.PrivateProfileData.DomainInfo temp = ((DomainInfo)oDomainInfo).UnderlyingObject;
            // temp is passed by ref, so a reassignment by the callee lands only in this local and
            // never reaches the wrapper.
            collection.AddDomainInfo(ref temp);
        }

        /// <summary>
        /// Same key-or-position dispatch as the indexer: a string deletes by key, and Remove(2)
        /// deletes zero-based position 1.
        /// </summary>
        public void Remove(object varIndex)
        {
            if (varIndex is string)
            {
                if (!collection.ContainsKey((string)varIndex))
                {
                    throw new ArgumentOutOfRangeException("varIndex");
                }
                collection.Remove((string)varIndex);
            }
            else
            {
                if (0 > (int)varIndex || collection.Count < (int)varIndex)
                {
                    throw new ArgumentOutOfRangeException("varIndex");
                }
                collection.RemoveAt((int)varIndex - 1);
            }
        }
    }

    /// <summary>
    /// Wraps one user record. It mirrors GroupInfo and adds UserID, UserPwd, IsTemp and
    /// IsAdminUser, with the same object-typed setters that cast to int, string or bool.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("3294FB8E-4C91-4B6E-8DCB-D753A84AE692"),
    ProgId("PrPFData.UserInfo")]

    public class UserInfo : IUserInfo
    {
        private Galtarix.PrivateProfileData.UserInfo userInfo;

        public UserInfo()
        {
            userInfo = new Galtarix.PrivateProfileData.UserInfo();
        }

        public UserInfo(Galtarix.PrivateProfileData.UserInfo userInfo)
        {
            this.userInfo = userInfo;
        }

        /// <summary>
        /// Read by ProfileData.LinkUser to unwrap an IUserInfo passed in from COM.
        /// </summary>
        internal Galtarix.PrivateProfileData.UserInfo UnderlyingObject
        {
            get { return userInfo; }
        }

        public bool IsAdminUser()
        {
            return userInfo.IsAdminUser();
        }

        public object ProfilePrimaryKey
        {
            get
            {
                return userInfo.PrimaryKey;
            }

            set
            {
                // Needs a value boxed as exactly int, as in GroupInfo.ProfilePrimaryKey.
                userInfo.PrimaryKey = (int)value;
            }
        }

        public object UserID
        {
            get
            {
                return userInfo.UserID;
            }

            set
            {
                userInfo.UserID = (string)value;
            }
        }

        public object name
        {
            get
            {
                return userInfo.Name;
            }

            set
            {
                userInfo.Name = (string)value;
            }
        }

        public object Description
        {
            get
            {
                return userInfo.Description;
            }

            set
            {
                userInfo.Description = (string)value;
            }
        }

        public object UserPwd
        {
            get
            {
                return userInfo.UserPwd;
            }

            set
            {
                userInfo.UserPwd = (string)value;
            }
        }

        public object ReadOnly
        {
            get
            {
                return userInfo.IsReadOnly;
            }

            set
            {
                userInfo.IsReadOnly = (bool)value;
            }
        }

        public bool Linked
        {
            get
            {
                return userInfo.Linked;
            }

            set
            {
                userInfo.Linked = value;
            }
        }

        public int DomainID
        {
            get
            {
                return userInfo.DomainID;
            }

            set
            {
                userInfo.DomainID = value;
            }
        }

        public IDomainInfo Domain
        {
            get
            {
                // Each read wraps the user's Domain in a new DomainInfo.
                return new DomainInfo(userInfo.Domain);
            }

            set
            {
                throw new NotImplementedException();
            }
        }

        public string SID
        {
            get
            {
                return userInfo.SID;
            }

            set
            {
                userInfo.SID = value;
            }
        }

        /// <summary>
        /// Connected, LinkType, IsTemp and UniqueID can only be read through this wrapper.
        /// </summary>
        public bool Connected
        {
            get
            {
                return userInfo.Connected;
            }
        }

        public string LinkType
        {
            get
            {
                return userInfo.LinkType;
            }
        }

        public bool IsTemp
        {
            get
            {
                return userInfo.IsTemp;
            }
        }

        public string UniqueID
        {
            get
            {
                return userInfo.UniqueID;
            }
        }
    }

    /// <summary>
    /// Main entry object. It forwards login state, transactions, rights checks and user and group
    /// maintenance to one wrapped ProfileData, and it wraps returned records and collections in
    /// this file's COM classes. Because it derives from MarshalByRefObject, it can be used across
    /// application-domain boundaries through a remoting proxy instead of by copy.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None),
    ComVisible(true),
    Guid("F2790C86-F477-4D3A-9E3A-B069960EF189"),
    ProgId("PrPFData.ProfileData")]

    public class ProfileData : MarshalByRefObject, IProfileData
    {
        /// <summary>
        /// The only field; every member below reads or calls it.
        /// </summary>
        private Galtarix.PrivateProfileData.ProfileData profileData;

        public ProfileData()
        {
            profileData = new Galtarix.PrivateProfileData.ProfileData();
        }

        public ProfileData(Galtarix.PrivateProfileData.ProfileData profileData)
        {
            this.profileData = profileData;
        }

        internal Galtarix.PrivateProfileData.ProfileData UnderlyingObject
        {
            get { return profileData; }
        }

        public string AscentPath
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Forwards initialisation to the wrapped object; this wrapper keeps no setup state of its
        /// own.
        /// </summary>
        public void InitProfileData()
        {
            profileData.InitProfileData();
        }

        /// <summary>
        /// Returns the wrapped object's answer unchanged.
        /// </summary>
        public bool ChangePassword(string sUserID, string sOldPwd, string sNewPwd)
        {
            return profileData.ChangePassword(sUserID, sOldPwd, sNewPwd);
        }

        /// <summary>
        /// BeginTrans, BeginTransactionWithoutRetries, CommitTrans and RollBackTrans each forward
        /// one call and keep no transaction state here, so pairing a begin with a commit or
        /// rollback is up to the caller.
        /// </summary>
        public int BeginTrans()
        {
            return profileData.BeginTrans();
        }

        public int BeginTransactionWithoutRetries()
        {
            return profileData.BeginTransactionWithoutRetries();
        }

        public void CommitTrans()
        {
            profileData.CommitTrans();
        }

        public void RollBackTrans()
        {
            profileData.RollBackTrans();
        }

        /// <summary>
        /// The login-state properties read the wrapped object on every access; nothing is cached in
        /// this wrapper.
        /// </summary>
        public bool IsCurrentlyLoggedin
        {
            get { return profileData.IsCurrentlyLoggedin; }
        }

        public object UserName
        {
            get { return profileData.UserName; }
        }

        public object UserID
        {
            get { return profileData.UserID; }
        }

        public object UserDescription
        {
            get { return profileData.UserDescription; }
        }

        public object UserProfileID
        {
            get { return profileData.UserProfileID; }
        }

        public void Logout()
        {
            profileData.Logout();
        }

        /// <summary>
        /// Passes the four values straight to the wrapped Load.
        /// </summary>
        public void Load(string userName, string userDescription, int userProfileId, string userId)
        {
            profileData.Load(userName, userDescription, userProfileId, userId);
        }

        public string GetAdminID()
        {
            return profileData.GetAdminID();
        }

        /// <summary>
        /// Returns the underlying _Collection as it is, without a wrapper from this file.
        /// </summary>
        public _Collection GetAdminUsers()
        {
            return profileData.GetAdminUsers();
        }

        public bool ValidateUser(string sUserID, string sPwd)
        {
            return profileData.ValidateUser(sUserID, sPwd);
        }

        /// <summary>
        /// Rights checks return the wrapped object's bool result unchanged.
        /// </summary>
        public bool HasRight(int lTableType, string strRightID)
        {
            return profileData.HasRight(lTableType, strRightID);
        }

        public bool DoesProfileHaveRight(int lProfKey, int lTableType, string strRightID)
        {
            return profileData.DoesProfileHaveRight(lProfKey, lTableType, strRightID);
        }

        public bool NoUsersAssignedToItem(int lTableType, string strItemID)
        {
            return profileData.NoUsersAssignedToItem(lTableType, strItemID);
        }

        public bool NoUsersWithTwoRights(int lTbType1, string strItemID1, int lTbType2, string strItemID2)
        {
            return profileData.NoUsersWithTwoRights(lTbType1, strItemID1, lTbType2, strItemID2);
        }

        public void LinkToDefaultGroupForNewItem(int lTableType, string strRightID)
        {
            profileData.LinkToDefaultGroupForNewItem(lTableType, strRightID);
        }

        /// <summary>
        /// Every collection query builds a new wrapper around what the wrapped object returns, so
        /// repeated calls give separate wrapper objects.
        /// </summary>
        public IUserInfoColl GetAssignedUsersColl(int lTbType, string strRightID)
        {
            return new UserInfoColl(profileData.GetAssignedUsersColl(lTbType, strRightID));
        }

        public IUserInfoColl GetAvailableUsersColl(int lTbType, string strRightID)
        {
            return new UserInfoColl(profileData.GetAvailableUsersColl(lTbType, strRightID));
        }

        public IGroupInfoColl GetAssignedGroupsColl(int lTbType, string strRightID)
        {
            return new GroupInfoColl(profileData.GetAssignedGroupsColl(lTbType, strRightID));
        }

        public IGroupInfoColl GetAvailableGroupsColl(int lTbType, string strRightID)
        {
            return new GroupInfoColl(profileData.GetAvailableGroupsColl(lTbType, strRightID));
        }

        public void AddProfileRight(int lProfKey, int lTbType, string strRightID)
        {
            profileData.AddProfileRight(lProfKey, lTbType, strRightID);
        }

        public void RemoveProfileRight(int sProfKey, int lTbType, string strRightID)
        {
            profileData.RemoveProfileRight(sProfKey, lTbType, strRightID);
        }

        /// <summary>
        /// Read and write go straight to the wrapped object's EnableUserProfiles.
        /// </summary>
        public bool EnableUserProfiles
        {
            get
            {
                return profileData.EnableUserProfiles;
            }
            set
            {
                profileData.EnableUserProfiles = value;
            }
        }

        public IUserInfoColl GetUsersColl()
        {
            return new UserInfoColl(profileData.GetUsersColl());
        }

        public IGroupInfoColl GetGroupsColl()
        {
            return new GroupInfoColl(profileData.GetGroupsColl());
        }

        public IGroupInfoColl GetMemberGroupsColl(int lProfileKey)
        {
            return new GroupInfoColl(profileData.GetMemberGroupsColl(lProfileKey));
        }

        public IUserInfoColl GetMemberUsersColl(int lProfileKey)
        {
            return new UserInfoColl(profileData.GetMemberUsersColl(lProfileKey));
        }

        public IGroupInfoColl GetNonMemberGroupsColl(int lProfileKey)
        {
            return new GroupInfoColl(profileData.GetNonMemberGroupsColl(lProfileKey));
        }

        public IUserInfoColl GetNonMemberUsersColl(int lProfileKey)
        {
            return new UserInfoColl(profileData.GetNonMemberUsersColl(lProfileKey));
        }

        public string GetDefaultGroup(int lTbType)
        {
            return profileData.GetDefaultGroup(lTbType);
        }

        public int GetDefaultGroupID(int lTbType)
        {
            return profileData.GetDefaultGroupID(lTbType);
        }

        /// <summary>
        /// sName is passed on by reference, so a value written by the underlying SetDefaultGroup
        /// reaches the COM caller.
        /// </summary>
        public void SetDefaultGroup(int lTbType, ref string sName)
        {
            profileData.SetDefaultGroup(lTbType, ref sName);
        }

        /// <summary>
        /// Same by-reference pass-through for the group key.
        /// </summary>
        public void SetDefaultGroupID(int lTbType, ref int lGroupPrimaryKey)
        {
            profileData.SetDefaultGroupID(lTbType, ref lGroupPrimaryKey);
        }

        /// <summary>
        /// The wrapped object creates the user, and the result is returned wrapped. The parameter
        /// order here (ID, password, name, description) differs from UserInfoColl.Add (key, ID,
        /// name, description, password).
        /// </summary>
        public IUserInfo AddUser(string strUserID, string sPwd, string sName, string sDesc, bool bLinked, int lDomainID, string strSID, bool bTemp)
        {
            return new UserInfo(profileData.AddUser(strUserID, sPwd, sName, sDesc, bLinked, lDomainID, strSID, bTemp));
        }

        public void LinkUser(ref IUserInfo oUser)
        {
            // oUser must be this assembly's UserInfo, or the cast throws InvalidCastException;
            // only its underlying record is sent on.
            Galtarix.PrivateProfileData.UserInfo temp = ((UserInfo)oUser).UnderlyingObject;
            // A reassignment by LinkUser lands only in temp, so the caller's oUser still refers to
            // the same wrapper.
            profileData.LinkUser(ref temp);
        }

        /// <summary>
        /// The path string is passed by reference, so the underlying call can write back to the
        /// caller.
        /// </summary>
        public void LinkUserFromADsPath(ref string oADsPAth)
        {
            profileData.LinkUserFromADsPath(ref oADsPAth);
        }

        public IGroupInfo AddGroup(string sName, string sDesc, bool bLinked, int lDomainID, string strSID)
        {
            return new GroupInfo(profileData.AddGroup(sName, sDesc, bLinked, lDomainID, strSID));
        }

        public void LinkGroup(ref IGroupInfo oGroup)
        {
            // Unwraps as LinkUser does; oGroup must be this assembly's GroupInfo.
            Galtarix.PrivateProfileData.GroupInfo temp = ((GroupInfo)oGroup).UnderlyingObject;
            profileData.LinkGroup(ref temp);
        }

        public void LinkGroupFromADsPath(ref string oADsPAth)
        {
            profileData.LinkGroupFromADsPath(ref oADsPAth);
        }

        /// <summary>
        /// DeleteUser and DeleteGroup take the primary key, not a collection position.
        /// </summary>
        public void DeleteUser(int lKey)
        {
            profileData.DeleteUser(lKey);
        }

        public void DeleteGroup(int lKey)
        {
            profileData.DeleteGroup(lKey);
        }

        /// <summary>
        /// Always returns null after forwarding; the object return type carries no result.
        /// </summary>
        public object UpdateUser(int lProfKey, string strUserID, string sPwd, string sName, string sDesc)
        {
            profileData.UpdateUser(lProfKey, strUserID, sPwd, sName, sDesc);
            return null;
        }

        public object UpdateGroup(int lProfKey, string sName, string sDesc)
        {
            profileData.UpdateGroup(lProfKey, sName, sDesc);
            return null;
        }

        /// <summary>
        /// Wraps the returned right items in a new RightItemColl, which uses 1-based positions.
        /// </summary>
        public IRightItemColl GetAssignedRightItemsColl(int lProfileKey, int lTbType)
        {
            return new RightItemColl(profileData.GetAssignedRightItemsColl(lProfileKey, lTbType));
        }

        public IRightItemColl GetAvailableRightItemsColl(int lProfileKey, int lTbType)
        {
            return new RightItemColl(profileData.GetAvailabledRightItemsColl(lProfileKey, lTbType));
        }

        /// <summary>
        /// Both arguments arrive as objects and are unboxed to int, so each must be a boxed int;
        /// RemoveUserGroupRelationship below takes ints directly.
        /// </summary>
        public void AddUserGroupRelationship(object lUser, object lGroup)
        {
            profileData.AddUserGroupRelationship((int)lUser, (int)lGroup);
        }

        public void RemoveUserGroupRelationship(int lUser, int lGroup)
        {
            profileData.RemoveUserGroupRelationhip(lUser, lGroup);
        }

        /// <summary>
        /// Lookups by key or by user ID are wrapped without a null check on the result.
        /// </summary>
        public IUserInfo GetUserInfo(int lKey)
        {
            return new UserInfo(profileData.GetUserInfo(lKey));
        }

        public IGroupInfo GetGroupInfo(int lKey)
        {
            return new GroupInfo(profileData.GetGroupInfo(lKey));
        }

        public IUserInfo GetUserInfoByID(string strUserID)
        {
            return new UserInfo(profileData.GetUserInfoByID(strUserID));
        }

        /// <summary>
        /// Forwards setup to the wrapped object.
        /// </summary>
        public void InitUserProfilesSetup()
        {
            profileData.InitUserProfilesSetup();
        }

        public void InitLinkedUnlinkedUsersGroups()
        {
            throw new NotImplementedException();
        }

        public void InitLinkedUnlinkedUsers()
        {
            throw new NotImplementedException();
        }

        public void InitLinkedUnlinkedGroups()
        {
            throw new NotImplementedException();
        }

        public bool UpdateLinkedUsers(ref IUserInfoColl oDeletedUsers)
        {
            // oDeletedUsers must be this assembly's UserInfoColl. Its underlying collection goes
            // on by ref, and a reassignment by the callee stays in temp, so the caller's
            // collection is not replaced; the bool result is passed back unchanged.
            Galtarix.PrivateProfileData.UserInfoColl temp = ((UserInfoColl)oDeletedUsers).UnderlyingObject;
            return profileData.UpdateLinkedUsers(ref temp);
        }

        public bool UpdateLinkedGroups(ref IGroupInfoColl oDeletedGroups)
        {
            // Same unwrapping as UpdateLinkedUsers; oDeletedGroups must be a GroupInfoColl from
            // this assembly.
            Galtarix.PrivateProfileData.GroupInfoColl temp = ((GroupInfoColl)oDeletedGroups).UnderlyingObject;
            return profileData.UpdateLinkedGroups(ref temp);
        }

        public void DeleteAllLinkedProfiles()
        {
            profileData.DeleteAllLinkedProfiles();
        }

        /// <summary>
        /// Answers true on every call; the wrapped object is not consulted.
        /// </summary>
        public bool IsEnterpriseLicenseEnabled()
        {
            return true;
        }

        public IGroupInfoColl GetLinkedGroupColl(ref IDomainInfo oDomain)
        {
            // Unwraps the DomainInfo as AddDomainInfo does, then wraps the returned groups in a
            // new GroupInfoColl.
            Galtarix.PrivateProfileData.DomainInfo temp = ((DomainInfo)oDomain).UnderlyingObject;
            return new GroupInfoColl(profileData.GetLinkedGroupColl(ref temp));
        }

        public IUserInfoColl GetLinkedUsersColl()
        {
            return new UserInfoColl(profileData.GetLinkedUsersColl());
        }

        public IUserInfoColl GetUnlinkedUsersColl()
        {
            return new UserInfoColl(profileData.GetUnlinkedUsersColl());
        }

        public IGroupInfoColl GetLinkedGroupsColl()
        {
            return new GroupInfoColl(profileData.GetLinkedGroupsColl());
        }

        public IGroupInfoColl GetUnlinkedGroupsColl()
        {
            return new GroupInfoColl(profileData.GetUnlinkedGroupsColl());
        }

        /// <summary>
        /// Read and write go straight to the wrapped object's EnableSingleSignOn.
        /// </summary>
        public bool EnableSingleSignOn
        {
            get
            {
                return profileData.EnableSingleSignOn;
            }
            set
            {
                profileData.EnableSingleSignOn = value;
            }
        }

        public bool IsLocalLogin
        {
            get { return profileData.IsLocalLogin; }
        }

        /// <summary>
        /// Forwards disposal to the wrapped object; this wrapper holds no other field to release.
        /// </summary>
        public void Dispose()
        {
            profileData.Dispose();
        }
    }
}
