/*
 * Declares a dual COM interface, implemented by a COM object outside this assembly, for loading,
 * editing, saving and querying server information records. The runtime dispatches each call to
 * that COM object, so none of the methods has a managed body. Most arguments are passed by
 * reference, so the COM object may write back into the caller's variables, including strings and
 * the connection state.
 */
namespace ESSystem
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using VBA;
    using Scripting;
    using ESCommon;
    
    
    [Guid("D21841C6-D549-4DD1-8B4F-F0A7F4D737BC")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _NFSServerInfoHelper
    {
        /// <summary>
        /// This is a read-write collection property whose getter and setter share one dispatch ID,
        /// as COM properties do. The setter passes the collection as an interface pointer.
        /// </summary>
        [DispId(1745027072)]
        VBA.Collection OldNFSServerInfos { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [DispId(1745027072)] [return: MarshalAs(UnmanagedType.Interface)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [DispId(1745027072)] [param: In] [param: Out] [param: MarshalAs(UnmanagedType.Interface)] set; }
        [DispId(1610809353)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool LoadOldNFSServerInfos([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string localPath);
        [DispId(1610809354)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Connect([In] [Out] ref CESType_ConnState st);
        /// <summary>
        /// The session ID is passed as a VARIANT (object), while user and md5 are passed as BSTRs.
        /// All three are by reference, so the COM object can change any of them.
        /// </summary>
        [DispId(1610809355)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Login([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object m_sessionId, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string user, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string md5);
        [DispId(1610809356)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool AddNFS([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string key, [In] [Out] ref CESType_NFSServerInfo item);
        [DispId(1610809357)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool RemoveNFS([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string index);
        [DispId(1610809358)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int NFSServerCount();
        /// <summary>
        /// Looks up one record by a 16-bit index passed by reference and returns the record as a
        /// struct by value.
        /// </summary>
        [DispId(1610809359)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        ESSystem.CESType_NFSServerInfo NFSItem([In] [Out] ref short index);
        [DispId(1610809360)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        VBA.Collection GetNFSItems();
        [DispId(1610809361)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Scripting.Dictionary NFSServerInfoByApp();
        [DispId(1610809362)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool SaveNFSServerInfoToXML([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string localPath);
        /// <summary>
        /// Unlike SaveNFSServerInfoToXML, this method takes the path by value, so the COM object
        /// cannot change the caller's string.
        /// </summary>
        [DispId(1610809363)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool LoadNFSServerInfoFromXML([In, MarshalAs(UnmanagedType.BStr)] string localPath);
        /// <summary>
        /// The last three parameters are marked optional. Of those, only m_sessionId is by
        /// reference, so it is the only one that can be written back to the caller.
        /// </summary>
        [DispId(1610809364)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetNFSServerInfo([In] short KeyName, [In, MarshalAs(UnmanagedType.BStr)] string keyValue, [In] [Out] [Optional] [MarshalAs(UnmanagedType.BStr)] ref string m_sessionId, [In] [Optional] [MarshalAs(UnmanagedType.BStr)] string user, [In] [Optional] [MarshalAs(UnmanagedType.BStr)] string md5);
    }
}
