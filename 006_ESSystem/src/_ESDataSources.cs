/*
 * Declares the dual COM interface of a data source collection, with members to connect, load all
 * entries, count them, fetch one and enumerate them. Count is a method rather than a property.
 */
namespace ESSystem {
    using System;
    using System.Runtime.InteropServices;
    using ESCommon;
    
    /// <summary>
    /// _ESDataSources
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [Guid("727D24D7-11CE-4B71-A342-E5FBF09DB58A")]
    public interface _ESDataSources {
        
        [DispId(1610809347)]
        void Connect([In()] [Out()] ref ESCommon.CESType_ConnState st);
        
        [DispId(1610809349)]
        bool GetAll();
        
        [DispId(1610809351)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object NewEnum();
        
        [DispId(1610809352)]
        int Count();
        
        [DispId(1610809353)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ESDataSource item([In()] [MarshalAs(UnmanagedType.Struct)] object index);
    }
}
