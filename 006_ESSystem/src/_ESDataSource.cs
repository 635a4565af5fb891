/*
 * Declares the dual COM interface for one data source object, with calls to connect, load it by
 * key, check and perform deletion, assign it to applications and list native tables. Members are
 * bound both by vtable order and by DispId, so neither may change unless the COM type library
 * changes too.
 */
namespace ESSystem {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using ESCommon;
    
    /// <summary>
    /// _ESDataSource
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [Guid("B034307D-9CFA-47C3-9789-B4D0A41B4225")]
    public interface _ESDataSource {
        
        [DispId(1610809363)]
        void Connect([In()] [Out()] ref ESCommon.CESType_ConnState st);
        
        [DispId(1610809364)]
        bool GetOne(
            [In()] short KeyName, 
            [In()] [MarshalAs(UnmanagedType.Struct)] object keyValue);
        
        [DispId(1610809365)]
        bool Delete(
            [In()] [Optional()] [DefaultParameterValue(0)] int Id, 
            [In()] [Out()] [Optional()] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant()] ref ESCommon._IDBAccessor dba);
        
        [DispId(1610809366)]
        bool CheckCanDelete(
            [In()] [Optional()] [DefaultParameterValue(0)] int Id, 
            [In()] [Out()] [Optional()] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant()] ref ESCommon._IDBAccessor dba);
        
        [DispId(1610809367)]
        bool AssignToApp(
            [In()] int dsId, 
            [In()] [MarshalAs(UnmanagedType.BStr)] string AppIds, 
            [In()] [Out()] [Optional()] [MarshalAs(UnmanagedType.Interface)] ref ESCommon._IDBAccessor dba);
        
        [DispId(1610809368)]
        bool RegisterFDS();
        
        [DispId(1610809371)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string AssignedApps([In()] [Optional()] [DefaultParameterValue(0)] int dsId);
        
        [DispId(1610809372)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ESCommon.DDTables GetNativeTables([In()] [MarshalAs(UnmanagedType.BStr)] string dsName);
        
        [DispId(1610809373)]
        bool checkUnique([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string msg);
    }
}
