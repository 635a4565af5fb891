/*
 * Declares a creatable COM collection of NFSServer objects with two parallel sets of operations.
 * One set is Add, item, Count, Remove and Clear. The other uses allApps_ counterparts, which also
 * look up and remove by name. GetAll and GetAllAppsServers each return a success flag. Every
 * extern method forwards through COM to the registered class. Implementing IEnumerable lets C#
 * foreach over the collection via GetEnumerator.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using ESCommon;

namespace ESSystem;

[Guid("9A463A86-7800-4063-B721-5FEE1EA73E48")]
[TypeLibType(TypeLibTypeFlags.FCanCreate)]
[ClassInterface(ClassInterfaceType.None)]
[ComImport]
public class NFSServersClass : _NFSServers, NFSServers, IEnumerable
{
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809347)]
	public virtual extern void Connect([In][Out] ref CESType_ConnState st);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809348)]
	public virtual extern void Add([MarshalAs(UnmanagedType.Interface)][In] NFSServer itm);

	/// <summary>
	/// index is an optional VARIANT passed by reference, so it can be omitted and is copied back
	/// after the call.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809349)]
	[return: MarshalAs(UnmanagedType.Interface)]
	public virtual extern NFSServer item([Optional][MarshalAs(UnmanagedType.Struct)][In][Out] ref object index);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809350)]
	public virtual extern int Count();

	/// <summary>
	/// DispId -4 is the standard DISPID_NEWENUM, and the function is hidden. The custom marshaler
	/// wraps the returned IEnumVARIANT as a .NET IEnumerator.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[TypeLibFunc(64)]
	[DispId(-4)]
	[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
	public virtual extern IEnumerator GetEnumerator();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809351)]
	public virtual extern void Clear();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809352)]
	public virtual extern void allApps_Add([MarshalAs(UnmanagedType.Interface)][In] NFSServer itm);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809353)]
	[return: MarshalAs(UnmanagedType.Interface)]
	public virtual extern NFSServer allApps_ItemByName([MarshalAs(UnmanagedType.BStr)][In] string Name);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809354)]
	[return: MarshalAs(UnmanagedType.Interface)]
	public virtual extern NFSServer allApps_Item([Optional][MarshalAs(UnmanagedType.Struct)][In][Out] ref object index);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809355)]
	public virtual extern int allApps_Count();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809356)]
	public virtual extern void allApps_Clear();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809357)]
	public virtual extern void allApps_Remove([MarshalAs(UnmanagedType.BStr)][In] string Name);

	/// <summary>
	/// Unlike item, Remove takes its VARIANT index in only, and the index is required.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809358)]
	public virtual extern void Remove([MarshalAs(UnmanagedType.Struct)][In] object index);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809360)]
	public virtual extern bool GetAll();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809361)]
	public virtual extern bool GetAllAppsServers();
}
