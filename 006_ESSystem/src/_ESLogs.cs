/*
 * Declares the dual COM interface for reading, saving and clearing system log records. Records
 * come back as _IRecordset interfaces, with optional paging and a filter struct set beforehand
 * through setFilter. Member order and DispIds must match the COM type library.
 */
namespace ESSystem {
    using System;
    using System.Runtime.InteropServices;
    using ESCommon;
    
    /// <summary>
    /// _ESLogs
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [Guid("D359445B-245C-4721-8E96-AE6470B95B85")]
    public interface _ESLogs {
        
        [DispId(1610809348)]
        void conn([In()] [Out()] ref ESCommon.CESType_ConnState st);
        
        [DispId(1610809349)]
        bool Clear();
        
        [DispId(1610809350)]
        void setFilter([In()] [Out()] ref CESType_FilterSysLog Filter);
        
        [DispId(1610809351)]
        [return: MarshalAs(UnmanagedType.Interface)]
        _IRecordset GetAll(
            [In()] [Optional()] [DefaultParameterValue(0)] int pageSize, 
            [In()] [Optional()] [DefaultParameterValue(0)] int pageNo, 
            [In()] [Out()] [Optional()] [DefaultParameterValue(0)] ref int rowCount);
        
        [DispId(1610809352)]
        bool saveSysLog([In()] [MarshalAs(UnmanagedType.BStr)] string vBakFile);
        
        [DispId(1610809353)]
        bool clearSysLog(
            [In()] [Out()] [Optional()] [DefaultParameterValue(false)] ref bool vSaveBackup, 
            [In()] [Out()] [Optional()] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string vBakFile);
        
        [DispId(1610809354)]
        [return: MarshalAs(UnmanagedType.Interface)]
        _IRecordset GetTaskHis([In()] short tId);
    }
}
