/*
 * Declares a creatable COM object for NFS server information: a count, index-based item lookup,
 * collection and per-app views, XML load and save, and connect and login calls. Every method is
 * extern with InternalCall, so each call passes through the runtime-callable wrapper to the COM
 * class registered under the Guid below. No logic runs in .NET. Members are reached through the
 * _NFSServerInfoHelper and NFSServerInfoHelper interfaces, because no class interface is
 * generated.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using ESCommon;
using Scripting;
using VBA;

namespace ESSystem;

[Guid("923164DF-F5DC-4822-82B7-08ADF7BC2BE1")]
[TypeLibType(TypeLibTypeFlags.FCanCreate)]
[ClassInterface(ClassInterfaceType.None)]
[ComImport]
public class NFSServerInfoHelperClass : _NFSServerInfoHelper, NFSServerInfoHelper
{
	/// <summary>
	/// The getter and setter share one DispId and carry SpecialName. Late-bound COM callers
	/// therefore see them as the get and put halves of one OldNFSServerInfos property holding a VBA
	/// Collection.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1745027072)]
	[SpecialName]
	[return: MarshalAs(UnmanagedType.Interface)]
	public virtual extern Collection get_OldNFSServerInfos();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1745027072)]
	[SpecialName]
	public virtual extern void set_OldNFSServerInfos([MarshalAs(UnmanagedType.Interface)][In][Out] ref Collection p0);

	/// <summary>
	/// localPath is a ref BSTR marshaled both ways, so pass a variable. Any change the component
	/// makes to it is copied back.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809353)]
	public virtual extern bool LoadOldNFSServerInfos([MarshalAs(UnmanagedType.BStr)][In][Out] ref string localPath);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809354)]
	public virtual extern void Connect([In][Out] ref CESType_ConnState st);

	/// <summary>
	/// All three arguments are copied back after the call. m_sessionId travels as a VARIANT, so it
	/// may hold any COM-compatible type.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809355)]
	public virtual extern void Login([MarshalAs(UnmanagedType.Struct)][In][Out] ref object m_sessionId, [MarshalAs(UnmanagedType.BStr)][In][Out] ref string user, [MarshalAs(UnmanagedType.BStr)][In][Out] ref string md5);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809356)]
	public virtual extern bool AddNFS([MarshalAs(UnmanagedType.BStr)][In][Out] ref string key, [In][Out] ref CESType_NFSServerInfo item);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809357)]
	public virtual extern bool RemoveNFS([MarshalAs(UnmanagedType.BStr)][In][Out] ref string index);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809358)]
	public virtual extern int NFSServerCount();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809359)]
	public virtual extern CESType_NFSServerInfo NFSItem([In][Out] ref short index);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809360)]
	[return: MarshalAs(UnmanagedType.Interface)]
	public virtual extern Collection GetNFSItems();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809361)]
	[return: MarshalAs(UnmanagedType.Interface)]
	public virtual extern Dictionary NFSServerInfoByApp();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809362)]
	public virtual extern bool SaveNFSServerInfoToXML([MarshalAs(UnmanagedType.BStr)][In][Out] ref string localPath);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809363)]
	public virtual extern bool LoadNFSServerInfoFromXML([MarshalAs(UnmanagedType.BStr)][In] string localPath);

	/// <summary>
	/// Only KeyName and keyValue are required. The optional session id is marshaled both ways; user
	/// and md5 go in only.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809364)]
	public virtual extern bool GetNFSServerInfo([In] short KeyName, [MarshalAs(UnmanagedType.BStr)][In] string keyValue, [Optional][MarshalAs(UnmanagedType.BStr)][In][Out] ref string m_sessionId, [Optional][MarshalAs(UnmanagedType.BStr)][In] string user, [Optional][MarshalAs(UnmanagedType.BStr)][In] string md5);
}
