/*
 * Declares the hidden COM interface that NFSServerInfoHelperClass implements. It lists the same
 * members with the same DispIds, so calls through this interface and through the class reach the
 * same COM methods. It adds no behaviour of its own: every method is InternalCall and runs in the
 * component.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using ESCommon;
using Scripting;
using VBA;

namespace ESSystem;

[CompilerGenerated]
[Guid("A7EE9238-A5CD-4b59-A96F-9C7F10A35071")]
[TypeLibType(TypeLibTypeFlags.FHidden)]
[ComImport]
public interface _NFSServerInfoHelper
{
	/// <summary>
	/// Get and set share DispId 1745027072, making them the two accessors of one COM property. Here
	/// they are declared as plain methods, so C# calls them by these names.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1745027072)]
	[return: MarshalAs(UnmanagedType.Interface)]
	Collection get_OldNFSServerInfos();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1745027072)]
	void set_OldNFSServerInfos([MarshalAs(UnmanagedType.Interface)][In][Out] ref Collection p0);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809353)]
	bool LoadOldNFSServerInfos([MarshalAs(UnmanagedType.BStr)][In][Out] ref string localPath);

	/// <summary>
	/// Connect here, like AddNFS's item, lacks an explicit [In][Out]. A ref parameter is still
	/// marshaled both ways, which matches the class declaration.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809354)]
	void Connect(ref CESType_ConnState st);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809355)]
	void Login([MarshalAs(UnmanagedType.Struct)][In][Out] ref object m_sessionId, [MarshalAs(UnmanagedType.BStr)][In][Out] ref string user, [MarshalAs(UnmanagedType.BStr)][In][Out] ref string md5);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809356)]
	bool AddNFS([MarshalAs(UnmanagedType.BStr)][In][Out] ref string key, ref CESType_NFSServerInfo item);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809357)]
	bool RemoveNFS([MarshalAs(UnmanagedType.BStr)][In][Out] ref string index);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809358)]
	int NFSServerCount();

	/// <summary>
	/// index is a short passed by reference, so the component may change the caller's variable.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809359)]
	CESType_NFSServerInfo NFSItem(ref short index);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809360)]
	[return: MarshalAs(UnmanagedType.Interface)]
	Collection GetNFSItems();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809361)]
	[return: MarshalAs(UnmanagedType.Interface)]
	Dictionary NFSServerInfoByApp();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809362)]
	bool SaveNFSServerInfoToXML([MarshalAs(UnmanagedType.BStr)][In][Out] ref string localPath);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809363)]
	bool LoadNFSServerInfoFromXML([MarshalAs(UnmanagedType.BStr)][In] string localPath);

	/// <summary>
	/// The key pair comes first and is required. The session id, user and md5 are optional, and
	/// only the session id is copied back.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809364)]
	bool GetNFSServerInfo([In] short KeyName, [MarshalAs(UnmanagedType.BStr)][In] string keyValue, [Optional][MarshalAs(UnmanagedType.BStr)][In][Out] ref string m_sessionId, [Optional][MarshalAs(UnmanagedType.BStr)][In] string user, [Optional][MarshalAs(UnmanagedType.BStr)][In] string md5);
}
