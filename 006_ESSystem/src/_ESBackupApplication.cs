/*
 * Declares the dual COM interface through which managed code drives a backup object. Four
 * properties appear as get_/set_ method pairs, and methods connect, back up data, locate and size
 * NFS servers, and write, show and remove log entries. The runtime binds to the COM object by the
 * interface GUID. Because the interface is dual, the member order must match the COM vtable, while
 * DispIds serve late-bound IDispatch callers.
 */
namespace ESSystem {
    using System;
    using System.Runtime.InteropServices;
    using Scripting;
    using VBA;
    using ESCommon;
    
    /// <summary>
    /// _ESBackupApplication
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [Guid("4D606FA3-44B0-4FBA-A285-117D2BC4B96B")]
    public interface _ESBackupApplication {
        
        /// <summary>
        /// The getter and setter of one property share a DispId, and IDispatch tells them apart by
        /// the invoke flag, so both halves must keep the same id.
        /// </summary>
        [DispId(1745027085)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Scripting.Dictionary get_NFSServerInfos();
        
        /// <summary>
        /// The Dictionary is passed by reference as an in/out interface pointer, so the COM side
        /// may replace the caller's reference.
        /// </summary>
        [DispId(1745027085)]
        void set_NFSServerInfos([In()] [Out()] [MarshalAs(UnmanagedType.Interface)] ref Scripting.Dictionary value);
        
        [DispId(1745027074)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_user();
        
        [DispId(1745027074)]
        void set_user([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string value);
        
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_md5();
        
        [DispId(1745027073)]
        void set_md5([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string value);
        
        [DispId(1745027072)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_SessionId();
        
        [DispId(1745027072)]
        void set_SessionId([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string value);
        
        /// <summary>
        /// The connection-state struct is passed by reference, so fields the COM method writes are
        /// copied back into the caller's variable.
        /// </summary>
        [DispId(1610809360)]
        void Connect([In()] [Out()] ref ESCommon.CESType_ConnState st);
        
        /// <summary>
        /// Both arguments are in/out, so the COM method may change the Dictionary reference or the
        /// path string the caller holds.
        /// </summary>
        [DispId(1610809361)]
        bool BackupNetDiskFile(
            [In()] [Out()] [MarshalAs(UnmanagedType.Interface)] ref Scripting.Dictionary Ids, 
            [In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string localPath);
        
        [DispId(1610809362)]
        bool BackupDB(
            [In()] [Out()] [MarshalAs(UnmanagedType.Interface)] ref Scripting.Dictionary Ids, 
            [In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string sPath);
        
        [DispId(1610809363)]
        bool Backup();
        
        [DispId(1610809364)]
        bool OnlyBackupDB();
        
        [DispId(1610809365)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object OnlyBackupNetDiskFile();
        
        [DispId(1610809366)]
        bool clearAppIds();
        
        [DispId(1610809367)]
        bool SaveConfigXml();
        
        [DispId(1610809368)]
        bool GetAppByWhere(
            [In()] [Out()] ref short KeyName, 
            [In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string keyValue);
        
        [DispId(1610809369)]
        bool CheckNFSServer();
        
        [DispId(1610809370)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object TotalNFSFolderSize();
        
        [DispId(1610809371)]
        bool FindNFSServer([In()] [Out()] [Optional()] [DefaultParameterValue(false)] ref bool isSingleApp);
        
        [DispId(1610809372)]
        bool WriteLog([In()] [Out()] [MarshalAs(UnmanagedType.BStr)] ref string log);
        
        [DispId(1610809373)]
        [return: MarshalAs(UnmanagedType.Interface)]
        VBA.Collection ShowLog();
        
        [DispId(1610809374)]
        bool RemoveLog([In()] [Out()] ref int index);
    }
}
