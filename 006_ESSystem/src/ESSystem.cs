/*
 * Declares runtime-callable wrappers for six COM classes, each created by the CLR from the CLSID
 * in its Guid attribute and implementing the pair of interfaces it names. Every member is an
 * extern with a runtime-supplied body that forwards the call to the COM object under its DispId.
 * Strings cross as BSTRs, object parameters and returns marked Struct as VARIANTs, and
 * interface-typed values as COM interface pointers. Each class exposes a Connect or conn method
 * that takes a CESType_ConnState by reference.
 */
namespace ESSystem
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport together with FCanCreate lets `new ESBackupApplicationClass()` create the COM
    /// object directly, and ClassInterfaceType.None means only the two listed interfaces are
    /// exposed, not a generated class interface.
    /// </summary>
    [ComImport, Guid("00CEC2C5-E973-4D05-9298-6B64CAD7A0F7"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
    public class ESBackupApplicationClass : _ESBackupApplication, ESBackupApplication
    {
        /// <summary>
        /// Each get_/set_ pair shares one DispId and is marked SpecialName as property accessors,
        /// but no C# property is declared over them, so callers call the methods by name. The
        /// dictionary is returned as a Scripting.Dictionary interface pointer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x6803000d)]
        public virtual extern Scripting.Dictionary get_NFSServerInfos();
        /// <summary>
        /// The setter takes its value by ref with In and Out, so the caller must pass a variable,
        /// and the COM side may write a different reference back into it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x6803000d)]
        public virtual extern void set_NFSServerInfos([In, Out, MarshalAs(UnmanagedType.Interface)] ref Scripting.Dictionary p0);
        /// <summary>
        /// The BStr return is converted into a new managed string, so changing that string does not
        /// reach the COM object; any change has to go through set_user.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x68030002)]
        public virtual extern string get_user();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x68030002)]
        public virtual extern void set_user([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x68030001)]
        public virtual extern string get_md5();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x68030001)]
        public virtual extern void set_md5([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x68030000)]
        public virtual extern string get_SessionId();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x68030000)]
        public virtual extern void set_SessionId([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        /// <summary>
        /// The connection state is passed by reference in both directions, so a CESType_ConnState
        /// value held by the caller may be changed by the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030010)]
        public virtual extern void Connect([In, Out] ref ESCommon.CESType_ConnState st);
        /// <summary>
        /// Both arguments are ByRef, so the dictionary reference and the path string may be
        /// replaced by the callee, and literals cannot be passed. The bool result is the only
        /// status the signature returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030011)]
        public virtual extern bool BackupNetDiskFile([In, Out, MarshalAs(UnmanagedType.Interface)] ref Scripting.Dictionary Ids, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string localPath);
        [DispId(0x60030012), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool BackupDB([In, Out, MarshalAs(UnmanagedType.Interface)] ref Scripting.Dictionary Ids, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string sPath);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030013)]
        public virtual extern bool Backup();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030014)]
        public virtual extern bool OnlyBackupDB();
        /// <summary>
        /// The VARIANT result comes back as a boxed object whose runtime type depends on what the
        /// COM object put in it, so callers have to check or cast it.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030015)]
        public virtual extern object OnlyBackupNetDiskFile();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030016)]
        public virtual extern bool clearAppIds();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030017)]
        public virtual extern bool SaveConfigXml();
        /// <summary>
        /// KeyName is a 16-bit short passed by reference, and keyValue a BSTR also passed by
        /// reference, so both caller variables can be overwritten.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030018)]
        public virtual extern bool GetAppByWhere([In, Out] ref short KeyName, [MarshalAs(UnmanagedType.BStr), In, Out] ref string keyValue);
        [DispId(0x60030019), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool CheckNFSServer();
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x6003001a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern object TotalNFSFolderSize();
        /// <summary>
        /// isSingleApp is optional and defaults to false, but it is still declared ByRef, so a
        /// value written back by the callee reaches a supplied variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003001b)]
        public virtual extern bool FindNFSServer([Optional, DefaultParameterValue(false), In, Out] ref bool isSingleApp);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003001c)]
        public virtual extern bool WriteLog([MarshalAs(UnmanagedType.BStr), In, Out] ref string log);
        /// <summary>
        /// The log entries come back as a VBA.Collection interface pointer and not as a managed
        /// list.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003001d)]
        public virtual extern VBA.Collection ShowLog();
        /// <summary>
        /// index is a 32-bit int passed by reference; the signature itself sets no range on it.
        /// </summary>
        [DispId(0x6003001e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool RemoveLog([In, Out] ref int index);
    }

    /// <summary>
    /// The class follows the same creation pattern as the other wrappers: its CLSID comes from the
    /// Guid attribute and only the listed interfaces are exposed.
    /// </summary>
    [ComImport, Guid("2DDB669F-C0B6-48A2-8388-CE6DD3CC6686"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class ESDataSourceClass : _ESDataSource, ESDataSource
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030013)]
        public virtual extern void Connect([In, Out] ref ESCommon.CESType_ConnState st);
        /// <summary>
        /// Unlike the ByRef members in this file, both parameters are In only, so nothing is copied
        /// back. keyValue is marshalled as a VARIANT, so a boxed int or a string are both
        /// converted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030014)]
        public virtual extern bool GetOne([In] short KeyName, [MarshalAs(UnmanagedType.Struct), In] object keyValue);
        /// <summary>
        /// Id defaults to 0 when omitted. dba is an optional ByRef _IDBAccessor whose default is
        /// marked with IDispatchConstant and not with a literal value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030015)]
        public virtual extern bool Delete([In, Optional, DefaultParameterValue(0)] int Id, [In, Out, MarshalAs(UnmanagedType.Interface), Optional, IDispatchConstant] ref ESCommon._IDBAccessor dba);
        [DispId(0x60030016), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool CheckCanDelete([Optional, DefaultParameterValue(0), In] int Id, [In, Out, MarshalAs(UnmanagedType.Interface), Optional, IDispatchConstant] ref ESCommon._IDBAccessor dba);
        /// <summary>
        /// AppIds is one BSTR and not an array, so any list of ids has to be packed into that
        /// single string by the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030017)]
        public virtual extern bool AssignToApp([In] int dsId, [MarshalAs(UnmanagedType.BStr), In] string AppIds, [MarshalAs(UnmanagedType.Interface), In, Out, Optional] ref ESCommon._IDBAccessor dba);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030018)]
        public virtual extern bool RegisterFDS();
        /// <summary>
        /// This is the only member here that uses a C# default parameter value directly (dsId = 0);
        /// the other optional ints use DefaultParameterValue attributes.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003001b)]
        public virtual extern string AssignedApps([In] int dsId = 0);
        /// <summary>
        /// The table set is returned as an ESCommon.DDTables interface pointer, and the data source
        /// is looked up by its BSTR name.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x6003001c)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ESCommon.DDTables GetNativeTables([MarshalAs(UnmanagedType.BStr), In] string dsName);
        /// <summary>
        /// msg is passed ByRef, so along with the bool result the callee can return text through
        /// the caller's string variable.
        /// </summary>
        [DispId(0x6003001d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool checkUnique([MarshalAs(UnmanagedType.BStr), In, Out] ref string msg);
    }

    /// <summary>
    /// This wrapper is a collection. Count is a method, not a property, and item together with
    /// NewEnum give indexed and enumerator access to ESDataSource objects.
    /// </summary>
    [ComImport, Guid("98B3A1CA-FB40-4D4C-A4EF-745FF43E6500"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
    public class ESDataSourcesClass : _ESDataSources, ESDataSources
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030003)]
        public virtual extern void Connect([In, Out] ref ESCommon.CESType_ConnState st);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030005)]
        public virtual extern bool GetAll();
        /// <summary>
        /// The enumerator is marshalled as a raw IUnknown into object, so it has to be cast to an
        /// enumerator interface before use.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IUnknown)]
        [DispId(0x60030007), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern object NewEnum();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030008)]
        public virtual extern int Count();
        /// <summary>
        /// index is a VARIANT, so a caller may pass a boxed number or a string, and the element
        /// comes back typed as the ESDataSource interface.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ESDataSource item([MarshalAs(UnmanagedType.Struct), In] object index);
    }

    /// <summary>
    /// The connect member here is named conn rather than Connect but has the same ByRef
    /// CESType_ConnState signature.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("CF89475C-F013-47F6-A1E8-85E296DD01FD"), ClassInterface(ClassInterfaceType.None)]
    public class ESImQClass : _ESImQ, ESImQ
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030003)]
        public virtual extern void conn([In, Out] ref ESCommon.CESType_ConnState st);
        /// <summary>
        /// Im is passed ByRef, so the callee can update the caller's CESType_Im. dba is optional
        /// and In only, so an accessor reference cannot be returned through it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030004)]
        public virtual extern bool push([In, Out] ref CESType_Im Im, [In, Optional, MarshalAs(UnmanagedType.Interface)] ESCommon._IDBAccessor dba);
    }

    /// <summary>
    /// A wrapper over a log store: setFilter takes a CESType_FilterSysLog, and the read methods
    /// return ESCommon._IRecordset interface pointers.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("CAA0F65C-7854-4E6D-AF80-FECCF1F1289F"), ClassInterface(ClassInterfaceType.None)]
    public class ESLogsClass : _ESLogs, ESLogs
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030004)]
        public virtual extern void conn([In, Out] ref ESCommon.CESType_ConnState st);
        [DispId(0x60030005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Clear();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030006)]
        public virtual extern void setFilter([In, Out] ref CESType_FilterSysLog Filter);
        /// <summary>
        /// pageSize and pageNo default to 0 when omitted. rowCount is ByRef and defaults to 0, so a
        /// variable passed in can receive a value written by the callee.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030007)]
        public virtual extern ESCommon._IRecordset GetAll([In, Optional, DefaultParameterValue(0)] int pageSize, [Optional, DefaultParameterValue(0), In] int pageNo, [Out, In, Optional, DefaultParameterValue(0)] ref int rowCount);
        [DispId(0x60030008), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool saveSysLog([MarshalAs(UnmanagedType.BStr), In] string vBakFile);
        /// <summary>
        /// Both optional parameters are ByRef, with vSaveBackup defaulting to false and vBakFile to
        /// an empty BSTR, and either can be written back.
        /// </summary>
        [DispId(0x60030009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool clearSysLog([Out, In, Optional, DefaultParameterValue(false)] ref bool vSaveBackup, [MarshalAs(UnmanagedType.BStr), In, Out, Optional, DefaultParameterValue("")] ref string vBakFile);
        /// <summary>
        /// tId is a 16-bit short, so a task id larger than 32767 cannot be passed without
        /// overflowing.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000a)]
        public virtual extern ESCommon._IRecordset GetTaskHis([In] short tId);
    }

    /// <summary>
    /// Mail queue wrapper; its push takes the CESType_mail by reference and an optional accessor,
    /// in the same shape as ESImQClass.push.
    /// </summary>
    [Guid("65E864A4-3C55-4858-A3B4-1114679AE19E"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport]
    public class ESMailQClass : _ESMailQ, ESMailQ
    {
        [DispId(0x60030004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void conn([In, Out] ref ESCommon.CESType_ConnState st);
        [DispId(0x60030005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void setFilter([In, Out] ref CESType_mailFilter Filter);
        /// <summary>
        /// Only State is required. For example, GetAll(s, rowCount: ref n) sends AppId, pageSize
        /// and pageNo as 0, sortName as an empty BSTR and sortType as default(CESEnum_OrdType),
        /// which is the enum's zero value. rowCount stays ByRef and can be written back.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x60030006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ESCommon._IRecordset GetAll([In] CESEnum_mailState State, [In, Optional, DefaultParameterValue(0)] int AppId, [In, Optional, DefaultParameterValue(0)] int pageSize, [Optional, DefaultParameterValue(0), In] int pageNo, [Out, In, Optional, DefaultParameterValue(0)] ref int rowCount, [In, MarshalAs(UnmanagedType.BStr)] string sortName = "", [In] ESCommon.CESEnum_OrdType sortType = default(ESCommon.CESEnum_OrdType));
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030007)]
        public virtual extern bool push([In, Out] ref CESType_mail sm, [Optional, In, MarshalAs(UnmanagedType.Interface)] ESCommon._IDBAccessor dba);
        /// <summary>
        /// The CESType_mail is returned by value with no MarshalAs, so its layout is set by the
        /// CESType_mail declaration and not by this signature.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030008)]
        public virtual extern CESType_mail getTop();
        [DispId(0x60030009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool Remove([MarshalAs(UnmanagedType.BStr), In] string Id);
        /// <summary>
        /// The dba default is an IDispatch constant, and the parameter is In only, so the call
        /// takes no accessor back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000a)]
        public virtual extern bool DeleteMailForWi([In, MarshalAs(UnmanagedType.BStr)] string wiId, [In, Optional, MarshalAs(UnmanagedType.Interface), IDispatchConstant] ESCommon._IDBAccessor dba);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000c)]
        public virtual extern bool SendOneMail([In, MarshalAs(UnmanagedType.BStr)] string mailTo, [In, MarshalAs(UnmanagedType.BStr)] string subject, [MarshalAs(UnmanagedType.BStr), In] string body);
        [DispId(0x6003000d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool sendWaitingEmail();
        /// <summary>
        /// AppId is ByRef and defaults to 0, while State is an In-only short with a C# default of
        /// 1. A call with no State argument therefore sends 1.
        /// </summary>
        [DispId(0x6003000e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool ClearSent([In, Out, Optional, DefaultParameterValue(0)] ref int AppId, [In] short State = 1);
        /// <summary>
        /// sEmId defaults to an empty BSTR and is ByRef, so a supplied string variable may be
        /// replaced by the callee.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000f)]
        public virtual extern bool GetMailAtts([MarshalAs(UnmanagedType.BStr), In, Out, Optional, DefaultParameterValue("")] ref string sEmId);
        /// <summary>
        /// emIds is a single BSTR, so more than one id has to be carried inside that one string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030010)]
        public virtual extern bool Resend([MarshalAs(UnmanagedType.BStr), In] string emIds);
    }
}
