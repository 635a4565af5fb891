/*
 * Declares six COM interfaces through which managed code calls into an existing COM component. One
 * covers a single application record with members named for NFS folders, database backup and
 * restore. One is a collection of applications. One schedules automatic tasks. Two cover a backup
 * plan and its collection, and one backs up several applications at once. None has a body: a COM
 * object is cast to each interface, found by its Guid, and every call is dispatched by the DispId
 * on the member. Every interface except the task one has a Connect or conn method taking a
 * CESType_ConnState by reference, while the task methods take an _IDBAccessor on each call
 * instead.
 */
namespace ESSystem
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.InteropServices;
    using ESCommon;

    /// <summary>
    /// ComImport means no managed class implements this; the runtime locates it on a COM object by
    /// the Guid, so the Guid and every DispId below must match the COM side exactly or casts and
    /// calls fail at run time.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute]
    [global::System.Runtime.InteropServices.GuidAttribute("CA45FB3C-A150-4BD2-AFC0-B98534CAEEF7")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    public interface _ESApplication
    {
        /// <summary>
        /// The index goes as a VARIANT in both directions, so a C# caller must pass a variable of
        /// type object, boxed or not, rather than a literal, and the callee may replace its value
        /// before the call returns.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030012)]
        bool removeNFSFolder([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] ref object index);

        /// <summary>
        /// Whatever the callee writes into item is copied back into the caller's variable after the
        /// call, because the parameter is marked both In and Out.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030013)]
        bool AddNFSFolder([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref ESCommon.CESType_NFSFolder item);

        /// <summary>
        /// The count comes back as a 32-bit int, while _ESBKPlans.Count below returns a 16-bit
        /// short, so loops over the two collections need different index types.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030014)]
        int NFSFoldersCount();

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030015)]
        bool clearNFSFolders();

        /// <summary>
        /// Takes its index the same way as removeNFSFolder, as a VARIANT by reference, and returns
        /// the folder item directly rather than a success flag.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030016)]
        ESCommon.CESType_NFSFolder NFSFolderItem([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] ref object index);

        /// <summary>
        /// Each set_/get_ pair shares one DispId, which is how a dispatch interface exposes a
        /// single property with a put and a get. Declared as two methods, it is called with method
        /// syntax from C#, and the setter needs a variable because the value goes by reference.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000f)]
        void set_NFSEnable([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000f)]
        bool get_NFSEnable();

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000e)]
        void set_NFSMenuEnable([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000e)]
        bool get_NFSMenuEnable();

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000d)]
        void set_SaveFileInNFS([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref bool p0);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000d)]
        bool get_SaveFileInNFS();

        /// <summary>
        /// MaxUn is a 16-bit short, so values above 32767 cannot be set through this pair.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000c)]
        void set_MaxUn([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref short p0);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000c)]
        short get_MaxUn();

        /// <summary>
        /// DftFolderId is carried as a 32-bit int, unlike the short used for MaxUn.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000b)]
        void set_DftFolderId([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref int p0);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000b)]
        int get_DftFolderId();

        /// <summary>
        /// st goes in and out, so the connection state the caller supplies can be updated by the
        /// callee; the same by-reference pattern appears on the Connect and conn members of the
        /// other interfaces.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030017)]
        void Connect([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref ESCommon.CESType_ConnState st);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030018)]
        bool getNFS([global::System.Runtime.InteropServices.In] short KeyName, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object keyValue, [global::System.Runtime.InteropServices.In] bool isHostDir = false, [global::System.Runtime.InteropServices.In] bool @default = false, [global::System.Runtime.InteropServices.In] bool onlyGetUseforUser = true);

        /// <summary>
        /// Takes the same two leading parameters as getNFS but none of its flags.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030019)]
        bool GetOne([global::System.Runtime.InteropServices.In] short KeyName, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object keyValue);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003001c)]
        bool RemoveNFS([global::System.Runtime.InteropServices.In] int Id);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003001d)]
        bool setNFS();

        /// <summary>
        /// needInit is optional with a declared default of true and is passed in and out, so when
        /// the caller supplies a variable the callee can change it.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003001e)]
        bool Create([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.DefaultParameterValue(true)] ref bool needInit);

        /// <summary>
        /// Omitting keepDB sends false.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030021)]
        bool Delete([global::System.Runtime.InteropServices.In] int Id, [global::System.Runtime.InteropServices.In] bool keepDB = false);

        /// <summary>
        /// bakFile is marshaled as a BSTR and passed in only.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030022)]
        bool Attach([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string bakFile);

        /// <summary>
        /// Backup and Restore both identify the record by an int Id and take their path as an
        /// input-only BSTR.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030023)]
        bool Backup([global::System.Runtime.InteropServices.In] int Id, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string path);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030024)]
        bool Restore([global::System.Runtime.InteropServices.In] int Id, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string bakFile);

        /// <summary>
        /// Omitting Id sends 0; the same default applies to Rename below.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030026)]
        bool Update([global::System.Runtime.InteropServices.In] int Id = 0);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030027)]
        bool Rename([global::System.Runtime.InteropServices.In] int Id = 0);

        /// <summary>
        /// msg is a BSTR passed in and out, so besides the bool result the callee can hand text
        /// back through it.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030028)]
        bool checkUnique([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string msg);

        /// <summary>
        /// path goes in and out, as in BackupDB and RestoreDB, so the callee can return a changed
        /// path to the caller's string variable.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030029)]
        bool BackupApplicationAll([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string path);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002a)]
        bool BackupDB([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string path);

        /// <summary>
        /// Of the three trailing optional strings, only SessionId is by reference, so a value the
        /// callee writes to it comes back; user and md5 go in only. CheckNFSServer below uses the
        /// same arrangement.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002b)]
        bool BackupNetDiskFile([global::System.Runtime.InteropServices.In] int AppId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string localPath, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string SessionId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string user, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string md5);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002c)]
        bool RestoreApplicationAll();

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002d)]
        bool RestoreDB([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string path);

        /// <summary>
        /// AppIds and MapingFolderIDs are passed as Scripting.Dictionary interface pointers, so the
        /// caller builds them with the scripting runtime's dictionary rather than a .NET
        /// collection; here both, and localPath, go in only.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002e)]
        bool RestoreFileToNetDisk([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] Scripting.Dictionary AppIds, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string localPath, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string SessionId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string user, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string md5, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] Scripting.Dictionary MapingFolderIDs);

        /// <summary>
        /// The result is a VARIANT surfaced as object, so the caller must check its runtime type
        /// before using it.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002f)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        object LoadFileState();

        /// <summary>
        /// Same parameter pattern as BackupNetDiskFile after its localPath: SessionId in and out,
        /// user and md5 in only.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030030)]
        bool CheckNFSServer([global::System.Runtime.InteropServices.In] int AppId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string SessionId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string user, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string md5);

        /// <summary>
        /// Unlike CheckNFSServer, SessionId here is input only, and the result comes back as a
        /// VARIANT typed object.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030031)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        object TotalNFSFolderSize([global::System.Runtime.InteropServices.In] int AppId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string SessionId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string user, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string md5);

        /// <summary>
        /// AppIds and localPath are by reference here, unlike in RestoreFileToNetDisk, so the
        /// callee may replace the dictionary or the path the caller passed.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030032)]
        bool CompareNFSFolderSize([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] ref Scripting.Dictionary AppIds, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string localPath, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string SessionId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string user, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string md5, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] Scripting.Dictionary MapingFolderIDs);

        /// <summary>
        /// Returns a VARIANT, whereas _ESBackUp.FindNFSServer further down takes a short AppId and
        /// returns bool.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030034)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        object FindNFSServer([global::System.Runtime.InteropServices.In] int AppId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string SessionId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string user, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string md5);

        /// <summary>
        /// AppId is a short here although the other AppId parameters are int, so a caller holding
        /// an int must narrow it; an unchecked cast wraps, for example (short)40000 gives -25536.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030036)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getDBNameByAppId([global::System.Runtime.InteropServices.In] short AppId);
    }

    /// <summary>
    /// Collection of applications; its item and Add members hand ESApplication objects in and out
    /// as interface pointers.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute]
    [global::System.Runtime.InteropServices.GuidAttribute("7205E4EF-AE6B-4AD6-A94A-D27D0DDAB42D")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    public interface _ESApplications
    {
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030003)]
        void Connect([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref ESCommon.CESType_ConnState st);

        /// <summary>
        /// GetAll and SetAppMaxUn take no arguments and report only a bool.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030004)]
        bool GetAll();

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030005)]
        bool SetAppMaxUn();

        /// <summary>
        /// The enumerator comes back only as an object marshaled from IUnknown, and the interface
        /// does not derive from IEnumerable, so foreach cannot run on it directly; index access
        /// goes through Count and item instead.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030006)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)]
        object NewEnum();

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030007)]
        int Count();

        /// <summary>
        /// Unlike _ESApplication.NFSFolderItem, the index here goes as a VARIANT by value, so a
        /// literal can be passed.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030008)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        ESApplication item([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object index);

        /// <summary>
        /// oApp goes in and out as an interface pointer, so after the call the caller's variable
        /// may refer to a different object than the one passed.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030009)]
        void Add([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] ref ESApplication oApp);
    }

    /// <summary>
    /// Has no connect method; each call instead receives the database accessor to use.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute]
    [global::System.Runtime.InteropServices.GuidAttribute("F55448DA-F110-4D05-951C-4F4FF9F5331A")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    public interface _ESAutoTaskBase
    {
        /// <summary>
        /// tId is the task identifier and dba the _IDBAccessor the call works through.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030000)]
        bool DeleteNoExec([global::System.Runtime.InteropServices.In] int tId, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] ESCommon._IDBAccessor dba);

        /// <summary>
        /// A DateTime marshals as an OLE Automation DATE, which holds no time zone, so the Kind of
        /// pTime is dropped and the callee receives the clock value as given.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030001)]
        bool NewSche([global::System.Runtime.InteropServices.In] int tId, [global::System.Runtime.InteropServices.In] System.DateTime pTime, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)] ESCommon._IDBAccessor dba);
    }

    /// <summary>
    /// A single backup plan; it connects through conn, not Connect.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute]
    [global::System.Runtime.InteropServices.GuidAttribute("2D0D677F-E9E8-4DF3-A6BD-DCF7DCEDD0B3")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    public interface _ESBKPlan
    {
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003000d)]
        void conn([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref ESCommon.CESType_ConnState st);

        /// <summary>
        /// Both parameters are optional, sending 0 and an empty string when omitted; keyValue is a
        /// BSTR here, not the VARIANT used by _ESApplication.GetOne.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003000e)]
        bool GetOne([global::System.Runtime.InteropServices.In] short KeyName = 0, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string keyValue = "");

        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003000f)]
        bool refreshSche();

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030011)]
        bool Save();

        /// <summary>
        /// Name goes in by value, unlike _ESApplication.checkUnique, which passes a message string
        /// by reference.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030012)]
        bool checkUnique([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);

        /// <summary>
        /// Omitting Id sends 0.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030016)]
        bool Delete([global::System.Runtime.InteropServices.In] int Id = 0);

        /// <summary>
        /// schNo is an int passed in only.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030018)]
        bool Exec([global::System.Runtime.InteropServices.In] int schNo);
    }

    /// <summary>
    /// Collection of backup plans; Add and item return ESBKPlan objects as interface pointers.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute]
    [global::System.Runtime.InteropServices.GuidAttribute("AC5F8234-BCC8-4B8E-A126-F8AF09D5F9FA")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    public interface _ESBKPlans
    {
        /// <summary>
        /// path is optional and passed in and out, so the callee can return a changed path; Id and
        /// Name go in only.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030003)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        ESBKPlan Add([global::System.Runtime.InteropServices.In] int Id, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out, global::System.Runtime.InteropServices.Optional, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string path);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030004)]
        bool GetAll();

        /// <summary>
        /// Count is a 16-bit short, so it cannot report more than 32767 plans.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030005)]
        short Count();

        /// <summary>
        /// The index goes as a VARIANT by value and the result comes back as a VARIANT, so the
        /// caller must inspect the returned object's type.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030006)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        object Remove([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object index);

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030007)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        ESBKPlan item([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object index);

        /// <summary>
        /// As in _ESApplications, the enumerator is exposed only as an IUnknown object and the
        /// interface itself cannot be used with foreach.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030008)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)]
        object NewEnum();

        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030009)]
        void conn([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref ESCommon.CESType_ConnState st);
    }

    /// <summary>
    /// Runs backups across applications; it connects with Connect rather than conn.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute]
    [global::System.Runtime.InteropServices.GuidAttribute("E4FEB4C3-8375-4220-BEBD-79516F4D4736")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    public interface _ESBackUp
    {
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030003)]
        void Connect([global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.Out] ref ESCommon.CESType_ConnState st);

        /// <summary>
        /// AppId is a short here, unlike the int taken by _ESApplication.FindNFSServer.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030005)]
        bool FindNFSServer([global::System.Runtime.InteropServices.In] short AppId);

        /// <summary>
        /// Ids is one BSTR, so several identifiers travel in a single string; filePath may be
        /// omitted, which sends an empty string.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030006)]
        bool BackupApps([global::System.Runtime.InteropServices.In] short backupType, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Ids, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string dbPath, [global::System.Runtime.InteropServices.In, global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string filePath = "");
    }
}
