/*
 * Binds managed code to six COM components: an application with its NFS folder list and backup and
 * restore calls, a collection of applications, an auto-task base, a backup plan and its
 * collection, and a backup runner that raises an event. Each component appears three times: a
 * member-less interface that callers hold, an underscore-prefixed dual interface that carries the
 * members and their DispIds, and a ComImport class whose extern virtual members have no managed
 * bodies. Every call is forwarded by the runtime callable wrapper to the COM server. The
 * collections hand out single items as interface references. Five components take a
 * CESType_ConnState through Connect or conn, while the auto-task base takes an _IDBAccessor on
 * each call instead.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Scripting;
using ESCommon;

namespace ESSystem
{
    /// <summary>
    /// Shares its GUID with _ESApplication and declares nothing of its own. The CoClass attribute
    /// lets C# code write new ESApplication(), which the compiler turns into creation of
    /// ESApplicationClass, so callers can keep this interface type and still reach every member of
    /// _ESApplication.
    /// </summary>
    [ComImport, CoClass(typeof(ESApplicationClass)), Guid("BD446BC5-6925-409F-A1A2-815E9EA44C10"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ESApplication : _ESApplication
    {
    }
    /// <summary>
    /// No InterfaceType attribute is given, so the runtime treats this as dual. Early-bound calls
    /// use vtable slots taken from declaration order, and late-bound callers use the DispIds.
    /// Reordering members or changing a DispId here would send calls to the wrong server method.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual), Guid("BD446BC5-6925-409F-A1A2-815E9EA44C10")]
    public interface _ESApplication
    {
        /// <summary>
        /// The index is marshalled as a VARIANT by reference, so any boxed value (an int, a string)
        /// is sent and the server may write a different value back into the caller's variable.
        /// Compare RemoveNFS, which takes a plain int Id under its own DispId.
        /// </summary>
        [DispId(1610809362), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool removeNFSFolder([In, Out, MarshalAs(UnmanagedType.Struct)] ref object index);
        /// <summary>
        /// The folder record travels in and out by reference, so after the call the caller's
        /// variable holds whatever the server left in it, not necessarily what was passed.
        /// </summary>
        [DispId(1610809363), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool AddNFSFolder([In, Out] ref CESType_NFSFolder item);
        /// <summary>
        /// Returned as a 32-bit int. Together with NFSFolderItem this allows walking the folder
        /// list, but this declaration does not fix whether indexes start at 0 or at 1.
        /// </summary>
        [DispId(1610809364), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int NFSFoldersCount();
        /// <summary>
        /// Takes no arguments; the bool comes straight from the server.
        /// </summary>
        [DispId(1610809365), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool clearNFSFolders();
        /// <summary>
        /// Same by-reference VARIANT index as removeNFSFolder, so the caller's index variable may
        /// be changed by the call.
        /// </summary>
        [DispId(1610809366), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        CESType_NFSFolder NFSFolderItem([In, Out, MarshalAs(UnmanagedType.Struct)] ref object index);
        /// <summary>
        /// The getter and setter of one COM property share DispId 1745027087 and are declared as
        /// two plain methods, not as a C# property. The value goes by ref, but because this is a
        /// COM method C# lets callers omit ref and pass a literal, such as set_NFSEnable(true),
        /// through a temporary.
        /// </summary>
        [DispId(1745027087), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_NFSEnable([In, Out] ref bool p0);
        [DispId(1745027087), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool get_NFSEnable();
        /// <summary>
        /// Property pair under DispId 1745027086, following the same set_/get_ pattern as
        /// NFSEnable.
        /// </summary>
        [DispId(1745027086), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_NFSMenuEnable([In, Out] ref bool p0);
        [DispId(1745027086), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool get_NFSMenuEnable();
        /// <summary>
        /// Property pair under DispId 1745027085. As with the other setters, a value written back
        /// by the server into the ref argument is lost when the caller passes a literal.
        /// </summary>
        [DispId(1745027085), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_SaveFileInNFS([In, Out] ref bool p0);
        [DispId(1745027085), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool get_SaveFileInNFS();
        /// <summary>
        /// The property is a 16-bit short, so only values from -32768 to 32767 can be set or read.
        /// </summary>
        [DispId(1745027084), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_MaxUn([In, Out] ref short p0);
        [DispId(1745027084), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        short get_MaxUn();
        /// <summary>
        /// Property pair under DispId 1745027083, carried as a 32-bit int.
        /// </summary>
        [DispId(1745027083), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_DftFolderId([In, Out] ref int p0);
        [DispId(1745027083), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int get_DftFolderId();
        /// <summary>
        /// The connection state is passed in and out by reference. The same CESType_ConnState type
        /// is also accepted by Connect or conn on ESApplications, ESBKPlan, ESBKPlans and ESBackUp.
        /// </summary>
        [DispId(1610809367), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Connect([In, Out] ref CESType_ConnState st);
        [DispId(1610809368), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool getNFS([In] short KeyName, [In, MarshalAs(UnmanagedType.Struct)] object keyValue, [In] bool isHostDir = false, [In] bool @default = false, [In] bool onlyGetUseforUser = true);
        /// <summary>
        /// Same KeyName and keyValue pair as getNFS, without the three flags.
        /// </summary>
        [DispId(1610809369), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetOne([In] short KeyName, [In, MarshalAs(UnmanagedType.Struct)] object keyValue);
        [DispId(1610809372), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool RemoveNFS([In] int Id);
        /// <summary>
        /// Takes no arguments, so whatever it acts on must already be held by the COM object.
        /// </summary>
        [DispId(1610809373), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool setNFS();
        /// <summary>
        /// needInit is optional and by reference, with a declared default of true. A C# caller that
        /// omits it gets a compiler-made temporary holding true, and anything the server writes
        /// back into it is discarded.
        /// </summary>
        [DispId(1610809374), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Create([In, Out, DefaultParameterValue(true), Optional] ref bool needInit);
        /// <summary>
        /// keepDB defaults to false when omitted; the default is baked into the calling code as
        /// with getNFS.
        /// </summary>
        [DispId(1610809377), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Delete([In] int Id, [In] bool keepDB = false);
        /// <summary>
        /// The backup file path is sent as a BSTR in one direction only.
        /// </summary>
        [DispId(1610809378), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Attach([In, MarshalAs(UnmanagedType.BStr)] string bakFile);
        /// <summary>
        /// Both the id and the path are input only. Unlike BackupApplicationAll and BackupDB, no
        /// path comes back to the caller.
        /// </summary>
        [DispId(1610809379), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Backup([In] int Id, [In, MarshalAs(UnmanagedType.BStr)] string path);
        /// <summary>
        /// Same shape as Backup: an int id and a BSTR backup file, neither returned.
        /// </summary>
        [DispId(1610809380), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Restore([In] int Id, [In, MarshalAs(UnmanagedType.BStr)] string bakFile);
        /// <summary>
        /// Id defaults to 0 when omitted; how the server treats 0 is decided on the COM side.
        /// </summary>
        [DispId(1610809382), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Update([In] int Id = 0);
        /// <summary>
        /// Same defaulted Id of 0 as Update, under its own DispId.
        /// </summary>
        [DispId(1610809383), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Rename([In] int Id = 0);
        /// <summary>
        /// msg is a by-reference BSTR, so the server can write text back into it. A caller must
        /// pass a string variable, not a literal, to read that text after the call.
        /// </summary>
        [DispId(1610809384), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool checkUnique([In, Out, MarshalAs(UnmanagedType.BStr)] ref string msg);
        /// <summary>
        /// path is in and out, so the caller's string may hold a different path once the call
        /// returns.
        /// </summary>
        [DispId(1610809385), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool BackupApplicationAll([In, Out, MarshalAs(UnmanagedType.BStr)] ref string path);
        [DispId(1610809386), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool BackupDB([In, Out, MarshalAs(UnmanagedType.BStr)] ref string path);
        /// <summary>
        /// This is one of six methods that take the optional SessionId, user and md5 trio. Only
        /// here and in CheckNFSServer is SessionId passed by reference, so a caller that supplies a
        /// variable can read back any session string the server writes.
        /// </summary>
        [DispId(1610809387), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool BackupNetDiskFile([In] int AppId, [In, MarshalAs(UnmanagedType.BStr)] string localPath, [In, Out, MarshalAs(UnmanagedType.BStr), Optional] ref string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5);
        /// <summary>
        /// Takes no path, unlike BackupApplicationAll, so any source location must come from state
        /// the COM object already holds.
        /// </summary>
        [DispId(1610809388), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool RestoreApplicationAll();
        [DispId(1610809389), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool RestoreDB([In, Out, MarshalAs(UnmanagedType.BStr)] ref string path);
        /// <summary>
        /// AppIds and MapingFolderIDs are Scripting runtime Dictionary objects passed as COM
        /// interface pointers. The second is optional. What keys and values they hold is left to
        /// the server.
        /// </summary>
        [DispId(1610809390), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool RestoreFileToNetDisk([In, MarshalAs(UnmanagedType.Interface)] Dictionary AppIds, [In, MarshalAs(UnmanagedType.BStr)] string localPath, [In, MarshalAs(UnmanagedType.BStr), Optional] string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5, [In, MarshalAs(UnmanagedType.Interface), Optional] Dictionary MapingFolderIDs);
        /// <summary>
        /// The result is a VARIANT surfaced as object, so callers have to test its runtime type
        /// before using it.
        /// </summary>
        [DispId(1610809391), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object LoadFileState();
        /// <summary>
        /// Shares the SessionId, user and md5 trio with BackupNetDiskFile, including the
        /// by-reference SessionId.
        /// </summary>
        [DispId(1610809392), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool CheckNFSServer([In] int AppId, [In, Out, MarshalAs(UnmanagedType.BStr), Optional] ref string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5);
        /// <summary>
        /// Returns a VARIANT as object, so the managed type depends on the VARIANT type the server
        /// picks. Unboxing straight to a fixed numeric type throws InvalidCastException if the
        /// types differ.
        /// </summary>
        [DispId(1610809393), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object TotalNFSFolderSize([In] int AppId, [In, MarshalAs(UnmanagedType.BStr), Optional] string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5);
        /// <summary>
        /// Both AppIds and localPath are in and out, so the server may replace the caller's
        /// dictionary reference and path string. The session trio and MapingFolderIDs are input
        /// only.
        /// </summary>
        [DispId(1610809394), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool CompareNFSFolderSize([In, Out, MarshalAs(UnmanagedType.Interface)] ref Dictionary AppIds, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string localPath, [In, MarshalAs(UnmanagedType.BStr), Optional] string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5, [In, MarshalAs(UnmanagedType.Interface), Optional] Dictionary MapingFolderIDs);
        /// <summary>
        /// Returns a VARIANT. ESBackUp has a FindNFSServer too, but that one takes a short AppId
        /// and returns bool, so the two are different calls despite the shared name.
        /// </summary>
        [DispId(1610809396), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object FindNFSServer([In] int AppId, [In, MarshalAs(UnmanagedType.BStr), Optional] string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5);
        /// <summary>
        /// AppId is a short here while the other AppId parameters are int. Passing an int needs an
        /// explicit cast, and an unchecked cast wraps values outside -32768 to 32767.
        /// </summary>
        [DispId(1610809398), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getDBNameByAppId([In] short AppId);
    }
    /// <summary>
    /// Its GUID is the class id used to create the COM object, distinct from the interface GUID.
    /// ClassInterface None stops the runtime from generating a class interface, and each extern
    /// member repeats the DispId of its interface counterpart, so both lists must change together.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("1ECA7EC3-BA3A-4989-8D44-CEE9431F488F"), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class ESApplicationClass : _ESApplication, ESApplication
    {
        /// <summary>
        /// Runtime-implemented: the wrapper forwards the call to the COM object, and a failing
        /// HRESULT from the server surfaces as an exception, typically COMException, rather than a
        /// false result.
        /// </summary>
        [DispId(1610809362), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool removeNFSFolder([In, Out, MarshalAs(UnmanagedType.Struct)] ref object index);
        [DispId(1610809363), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool AddNFSFolder([In, Out] ref CESType_NFSFolder item);
        [DispId(1610809364), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int NFSFoldersCount();
        [DispId(1610809365), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool clearNFSFolders();
        [DispId(1610809366), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern CESType_NFSFolder NFSFolderItem([In, Out, MarshalAs(UnmanagedType.Struct)] ref object index);
        [DispId(1745027087), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_NFSEnable([In, Out] ref bool p0);
        [DispId(1745027087), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool get_NFSEnable();
        [DispId(1745027086), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_NFSMenuEnable([In, Out] ref bool p0);
        [DispId(1745027086), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool get_NFSMenuEnable();
        [DispId(1745027085), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_SaveFileInNFS([In, Out] ref bool p0);
        [DispId(1745027085), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool get_SaveFileInNFS();
        [DispId(1745027084), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_MaxUn([In, Out] ref short p0);
        [DispId(1745027084), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short get_MaxUn();
        [DispId(1745027083), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_DftFolderId([In, Out] ref int p0);
        [DispId(1745027083), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int get_DftFolderId();
        /// <summary>
        /// Same by-reference connection state as the interface member; the class adds no behaviour
        /// of its own.
        /// </summary>
        [DispId(1610809367), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Connect([In, Out] ref CESType_ConnState st);
        [DispId(1610809368), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool getNFS([In] short KeyName, [In, MarshalAs(UnmanagedType.Struct)] object keyValue, [In] bool isHostDir = false, [In] bool @default = false, [In] bool onlyGetUseforUser = true);
        [DispId(1610809369), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool GetOne([In] short KeyName, [In, MarshalAs(UnmanagedType.Struct)] object keyValue);
        [DispId(1610809372), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool RemoveNFS([In] int Id);
        [DispId(1610809373), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool setNFS();
        /// <summary>
        /// Repeats the interface's Optional and DefaultParameterValue(true) attributes so that
        /// calls made through the class type get the same default.
        /// </summary>
        [DispId(1610809374), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Create([In, Out, DefaultParameterValue(true), Optional] ref bool needInit);
        [DispId(1610809377), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Delete([In] int Id, [In] bool keepDB = false);
        [DispId(1610809378), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Attach([In, MarshalAs(UnmanagedType.BStr)] string bakFile);
        [DispId(1610809379), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Backup([In] int Id, [In, MarshalAs(UnmanagedType.BStr)] string path);
        [DispId(1610809380), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Restore([In] int Id, [In, MarshalAs(UnmanagedType.BStr)] string bakFile);
        [DispId(1610809382), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Update([In] int Id = 0);
        [DispId(1610809383), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Rename([In] int Id = 0);
        [DispId(1610809384), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool checkUnique([In, Out, MarshalAs(UnmanagedType.BStr)] ref string msg);
        [DispId(1610809385), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool BackupApplicationAll([In, Out, MarshalAs(UnmanagedType.BStr)] ref string path);
        [DispId(1610809386), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool BackupDB([In, Out, MarshalAs(UnmanagedType.BStr)] ref string path);
        [DispId(1610809387), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool BackupNetDiskFile([In] int AppId, [In, MarshalAs(UnmanagedType.BStr)] string localPath, [In, Out, MarshalAs(UnmanagedType.BStr), Optional] ref string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5);
        [DispId(1610809388), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool RestoreApplicationAll();
        [DispId(1610809389), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool RestoreDB([In, Out, MarshalAs(UnmanagedType.BStr)] ref string path);
        /// <summary>
        /// Callers holding the class type see the same two Dictionary parameters, with
        /// MapingFolderIDs optional.
        /// </summary>
        [DispId(1610809390), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool RestoreFileToNetDisk([In, MarshalAs(UnmanagedType.Interface)] Dictionary AppIds, [In, MarshalAs(UnmanagedType.BStr)] string localPath, [In, MarshalAs(UnmanagedType.BStr), Optional] string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5, [In, MarshalAs(UnmanagedType.Interface), Optional] Dictionary MapingFolderIDs);
        [DispId(1610809391), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object LoadFileState();
        [DispId(1610809392), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool CheckNFSServer([In] int AppId, [In, Out, MarshalAs(UnmanagedType.BStr), Optional] ref string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5);
        [DispId(1610809393), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object TotalNFSFolderSize([In] int AppId, [In, MarshalAs(UnmanagedType.BStr), Optional] string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5);
        [DispId(1610809394), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool CompareNFSFolderSize([In, Out, MarshalAs(UnmanagedType.Interface)] ref Dictionary AppIds, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string localPath, [In, MarshalAs(UnmanagedType.BStr), Optional] string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5, [In, MarshalAs(UnmanagedType.Interface), Optional] Dictionary MapingFolderIDs);
        [DispId(1610809396), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object FindNFSServer([In] int AppId, [In, MarshalAs(UnmanagedType.BStr), Optional] string SessionId, [In, MarshalAs(UnmanagedType.BStr), Optional] string user, [In, MarshalAs(UnmanagedType.BStr), Optional] string md5);
        /// <summary>
        /// Keeps the BStr return marshalling of the interface member, so the result arrives as a
        /// managed string.
        /// </summary>
        [DispId(1610809398), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getDBNameByAppId([In] short AppId);
    }

    /// <summary>
    /// Member-less coclass interface; new ESApplications() creates ESApplicationsClass.
    /// </summary>
    [ComImport, Guid("6C270973-BA52-4F86-AFB3-3498CA51F71D"), CoClass(typeof(ESApplicationsClass)), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ESApplications : _ESApplications
    {
    }
    /// <summary>
    /// Collection contract. Connect comes first in declaration order here, whereas _ESBKPlans
    /// declares conn last; each order must match its own server vtable.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual), Guid("6C270973-BA52-4F86-AFB3-3498CA51F71D")]
    public interface _ESApplications
    {
        /// <summary>
        /// Takes the same by-reference CESType_ConnState as the single application's Connect.
        /// </summary>
        [DispId(1610809347), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Connect([In, Out] ref CESType_ConnState st);
        /// <summary>
        /// Takes no arguments and returns the server's bool rather than the items themselves; items
        /// are reached afterwards through Count and item.
        /// </summary>
        [DispId(1610809348), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetAll();
        /// <summary>
        /// Takes no arguments and returns bool; what it reads or writes is decided by the server.
        /// </summary>
        [DispId(1610809349), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool SetAppMaxUn();
        /// <summary>
        /// Returned as a raw IUnknown. The class does not implement IEnumerable or expose
        /// GetEnumerator, so a C# foreach does not compile against it. Iteration goes through Count
        /// and item, or through this object cast to an enumerator interface.
        /// </summary>
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object NewEnum();
        /// <summary>
        /// Returned as a 32-bit int, while ESBKPlans.Count returns a short.
        /// </summary>
        [DispId(1610809351), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int Count();
        /// <summary>
        /// Unlike removeNFSFolder, the VARIANT index is passed by value, so the caller's variable
        /// is never changed. The result is an ESApplication interface reference.
        /// </summary>
        [DispId(1610809352), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ESApplication item([In, MarshalAs(UnmanagedType.Struct)] object index);
        /// <summary>
        /// The application is passed by reference as an interface pointer, so the server may leave
        /// a different object in the caller's variable after adding.
        /// </summary>
        [DispId(1610809353), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Add([In, Out, MarshalAs(UnmanagedType.Interface)] ref ESApplication oApp);
    }
    /// <summary>
    /// Creatable class for the collection; its members mirror _ESApplications with matching
    /// DispIds.
    /// </summary>
    [ComImport, Guid("C5B2F57A-7BAF-4499-B9A3-D2020A4AA78E"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class ESApplicationsClass : _ESApplications, ESApplications
    {
        [DispId(1610809347), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Connect([In, Out] ref CESType_ConnState st);
        [DispId(1610809348), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool GetAll();
        [DispId(1610809349), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool SetAppMaxUn();
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        public virtual extern object NewEnum();
        [DispId(1610809351), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int Count();
        [DispId(1610809352), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern ESApplication item([In, MarshalAs(UnmanagedType.Struct)] object index);
        /// <summary>
        /// The by-reference interface argument matches the interface declaration exactly; a
        /// mismatch would break calls made through the class type.
        /// </summary>
        [DispId(1610809353), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Add([In, Out, MarshalAs(UnmanagedType.Interface)] ref ESApplication oApp);
    }

    /// <summary>
    /// This interface's TypeLibType also carries FCanCreate, and CoClass ties it to
    /// ESAutoTaskBaseClass.
    /// </summary>
    [ComImport, CoClass(typeof(ESAutoTaskBaseClass)), TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("35950428-7D07-46F7-90E3-119ED3E8DF83")]
    public interface ESAutoTaskBase : _ESAutoTaskBase
    {
    }
    /// <summary>
    /// Neither method uses a connection state. Each call takes the task id and an _IDBAccessor, so
    /// the caller supplies the database accessor every time.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual), Guid("35950428-7D07-46F7-90E3-119ED3E8DF83")]
    public interface _ESAutoTaskBase
    {
        /// <summary>
        /// tId is a 32-bit int, and the accessor is passed as a COM interface pointer.
        /// </summary>
        [DispId(1610809344), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool DeleteNoExec([In] int tId, [In, MarshalAs(UnmanagedType.Interface)] _IDBAccessor dba);
        /// <summary>
        /// The DateTime is marshalled as an OLE Automation DATE, a double, so its DateTimeKind is
        /// not carried across.
        /// </summary>
        [DispId(1610809345), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool NewSche([In] int tId, [In] DateTime pTime, [In, MarshalAs(UnmanagedType.Interface)] _IDBAccessor dba);
    }
    /// <summary>
    /// Creatable class whose two extern methods mirror _ESAutoTaskBase.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("1C519057-D6A5-4BC1-86FA-45C4F0B26B03"), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class ESAutoTaskBaseClass : _ESAutoTaskBase, ESAutoTaskBase
    {
        [DispId(1610809344), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool DeleteNoExec([In] int tId, [In, MarshalAs(UnmanagedType.Interface)] _IDBAccessor dba);
        [DispId(1610809345), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool NewSche([In] int tId, [In] DateTime pTime, [In, MarshalAs(UnmanagedType.Interface)] _IDBAccessor dba);
    }

    /// <summary>
    /// Its TypeLibType lists only FDispatchable, while _ESBKPlan is dual; calls still go through
    /// _ESBKPlan's members.
    /// </summary>
    [ComImport, CoClass(typeof(ESBKPlanClass)), TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("CFEEBC5E-7634-45BB-8023-E0062060D440")]
    public interface ESBKPlan : _ESBKPlan
    {
    }
    /// <summary>
    /// Single-plan contract: connect, load one record, refresh, save, check a name, delete and run.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual), Guid("CFEEBC5E-7634-45BB-8023-E0062060D440")]
    public interface _ESBKPlan
    {
        /// <summary>
        /// Named conn rather than Connect, but it takes the same by-reference connection state.
        /// </summary>
        [DispId(1610809357), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void conn([In, Out] ref CESType_ConnState st);
        /// <summary>
        /// Here keyValue is a BSTR defaulting to an empty string and KeyName defaults to 0, whereas
        /// ESApplication.GetOne takes a VARIANT key value with no defaults.
        /// </summary>
        [DispId(1610809358), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetOne([In] short KeyName = 0, [In, MarshalAs(UnmanagedType.BStr)] string keyValue = "");
        /// <summary>
        /// Takes no arguments and returns the server's bool.
        /// </summary>
        [DispId(1610809359), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool refreshSche();
        /// <summary>
        /// Takes no arguments, so what is saved is whatever state the object holds.
        /// </summary>
        [DispId(1610809361), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Save();
        /// <summary>
        /// Takes the name as input only, unlike ESApplication.checkUnique, which returns a message
        /// through a by-reference string.
        /// </summary>
        [DispId(1610809362), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool checkUnique([In, MarshalAs(UnmanagedType.BStr)] string Name);
        /// <summary>
        /// Id defaults to 0 when omitted, with the default baked into callers as elsewhere.
        /// </summary>
        [DispId(1610809366), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Delete([In] int Id = 0);
        /// <summary>
        /// schNo is required and has no default.
        /// </summary>
        [DispId(1610809368), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Exec([In] int schNo);
    }
    /// <summary>
    /// Creatable class whose extern members mirror _ESBKPlan with the same DispIds.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("762C949C-7080-4029-9D18-34ABEBF8AA64")]
    public class ESBKPlanClass : _ESBKPlan, ESBKPlan
    {
        [DispId(1610809357), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void conn([In, Out] ref CESType_ConnState st);
        [DispId(1610809358), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool GetOne([In] short KeyName = 0, [In, MarshalAs(UnmanagedType.BStr)] string keyValue = "");
        [DispId(1610809359), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool refreshSche();
        [DispId(1610809361), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Save();
        [DispId(1610809362), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool checkUnique([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(1610809366), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Delete([In] int Id = 0);
        [DispId(1610809368), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Exec([In] int schNo);
    }

    /// <summary>
    /// Member-less coclass interface for the plan collection; new ESBKPlans() creates
    /// ESBKPlansClass.
    /// </summary>
    [ComImport, CoClass(typeof(ESBKPlansClass)), TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("4E94106E-76D0-43A9-B058-97D95C451646")]
    public interface ESBKPlans : _ESBKPlans
    {
    }
    /// <summary>
    /// Collection contract whose member order differs from _ESApplications, with Add first and conn
    /// last.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual), Guid("4E94106E-76D0-43A9-B058-97D95C451646")]
    public interface _ESBKPlans
    {
        /// <summary>
        /// Returns the new ESBKPlan reference. path is optional but in and out, so a caller passing
        /// a variable may find it changed.
        /// </summary>
        [DispId(1610809347), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ESBKPlan Add([In] int Id, [In, MarshalAs(UnmanagedType.BStr)] string Name, [In, Out, MarshalAs(UnmanagedType.BStr), Optional] ref string path);
        /// <summary>
        /// Takes no arguments and returns the server's bool, as in ESApplications.GetAll.
        /// </summary>
        [DispId(1610809348), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetAll();
        /// <summary>
        /// Returned as a 16-bit short, so the count it can report is capped at 32767.
        /// </summary>
        [DispId(1610809349), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        short Count();
        /// <summary>
        /// Both the index and the result are VARIANTs. The caller has to inspect the returned
        /// object's type, since the declaration does not fix it.
        /// </summary>
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object Remove([In, MarshalAs(UnmanagedType.Struct)] object index);
        /// <summary>
        /// VARIANT index by value, returning a plan interface reference.
        /// </summary>
        [DispId(1610809351), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ESBKPlan item([In, MarshalAs(UnmanagedType.Struct)] object index);
        /// <summary>
        /// Raw IUnknown, as in ESApplications.NewEnum; foreach does not work on this class
        /// directly.
        /// </summary>
        [DispId(1610809352), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object NewEnum();
        /// <summary>
        /// Same by-reference connection state as ESBKPlan.conn.
        /// </summary>
        [DispId(1610809353), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void conn([In, Out] ref CESType_ConnState st);
    }
    /// <summary>
    /// Creatable class mirroring _ESBKPlans member for member.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), Guid("8E3EF66F-2A2D-4BD9-B609-269574F13D55")]
    public class ESBKPlansClass : _ESBKPlans, ESBKPlans
    {
        [DispId(1610809347), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern ESBKPlan Add([In] int Id, [In, MarshalAs(UnmanagedType.BStr)] string Name, [In, Out, MarshalAs(UnmanagedType.BStr), Optional] ref string path);
        [DispId(1610809348), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool GetAll();
        [DispId(1610809349), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern short Count();
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object Remove([In, MarshalAs(UnmanagedType.Struct)] object index);
        [DispId(1610809351), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern ESBKPlan item([In, MarshalAs(UnmanagedType.Struct)] object index);
        [DispId(1610809352), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        public virtual extern object NewEnum();
        [DispId(1610809353), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void conn([In, Out] ref CESType_ConnState st);
    }

    /// <summary>
    /// Member-less coclass interface; new ESBackUp() creates ESBackUpClass, which also exposes the
    /// sendDBname event.
    /// </summary>
    [ComImport, CoClass(typeof(ESBackUpClass)), Guid("5528939F-EAAB-4A4E-9701-21110A7ED873"), TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ESBackUp : _ESBackUp
    {
    }
    /// <summary>
    /// Dual contract with three members: connect, look up a server for a short AppId, and run a
    /// backup.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("5528939F-EAAB-4A4E-9701-21110A7ED873")]
    public interface _ESBackUp
    {
        /// <summary>
        /// Same by-reference CESType_ConnState as the other Connect methods.
        /// </summary>
        [DispId(1610809347), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Connect([In, Out] ref CESType_ConnState st);
        /// <summary>
        /// Returns bool from a short AppId, unlike ESApplication.FindNFSServer, which takes an int
        /// and returns a VARIANT.
        /// </summary>
        [DispId(1610809349), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool FindNFSServer([In] short AppId);
        /// <summary>
        /// Ids is one BSTR rather than a collection, so several ids must be packed into a string in
        /// whatever form the server parses. filePath defaults to an empty string through Optional
        /// and DefaultParameterValue.
        /// </summary>
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool BackupApps([In] short backupType, [In, MarshalAs(UnmanagedType.BStr)] string Ids, [In, MarshalAs(UnmanagedType.BStr)] string dbPath, [In, MarshalAs(UnmanagedType.BStr), Optional, DefaultParameterValue("")] string filePath);
    }
    /// <summary>
    /// ComSourceInterfaces names ESSystem.__ESBackUp as the outgoing event interface, in the
    /// null-separated, double-null-terminated form the attribute expects. Implementing
    /// __ESBackUp_Event is what lets callers attach handlers to sendDBname with +=.
    /// </summary>
    [ComImport, ComSourceInterfaces("ESSystem.__ESBackUp\0\0"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), Guid("67F8DB05-FB04-47A2-AF3A-DBD2A5043F8E")]
    public class ESBackUpClass : _ESBackUp, ESBackUp, __ESBackUp_Event
    {
        [DispId(1610809347), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Connect([In, Out] ref CESType_ConnState st);
        [DispId(1610809349), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool FindNFSServer([In] short AppId);
        /// <summary>
        /// The C# = "" default writes the same metadata as the interface's Optional and
        /// DefaultParameterValue("") pair.
        /// </summary>
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool BackupApps([In] short backupType, [In, MarshalAs(UnmanagedType.BStr)] string Ids, [In, MarshalAs(UnmanagedType.BStr)] string dbPath, [In, MarshalAs(UnmanagedType.BStr)] string filePath = "");
        /// <summary>
        /// The runtime implements this event accessor: adding a handler hooks a sink to the COM
        /// object's connection point, and the delegate is invoked when the server raises
        /// sendDBname.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void add_sendDBname(__ESBackUp_sendDBnameEventHandler handler);
        /// <summary>
        /// Detaches a handler added through add_sendDBname. Until it is removed, the sink keeps the
        /// delegate, and anything it captures, reachable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void remove_sendDBname(__ESBackUp_sendDBnameEventHandler handler);
    }
}
