/*
 * Declares a two-member dual COM interface. conn takes a connection-state struct by reference.
 * push takes a CESType_Im struct by reference plus an optional database accessor, which is passed
 * in only.
 */
namespace ESSystem {
    using System;
    using System.Runtime.InteropServices;
    using ESCommon;
    
    /// <summary>
    /// _ESImQ
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [Guid("5E375F16-AA38-458D-89B2-AB23483363CB")]
    public interface _ESImQ {
        
        [DispId(1610809347)]
        void conn([In()] [Out()] ref ESCommon.CESType_ConnState st);
        
        [DispId(1610809348)]
        bool push([In()] [Out()] ref CESType_Im Im, [In()] [Optional()] [MarshalAs(UnmanagedType.Interface)] _IDBAccessor dba);
    }
}
