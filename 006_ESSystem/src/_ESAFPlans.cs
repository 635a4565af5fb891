/*
 * Declares the hidden dual COM interface for a collection of ESAFPlan objects. It can connect,
 * count, add, remove and fetch by VARIANT index, enumerate, and load everything with GetAll, and
 * it exposes the last error.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using ESCommon;

namespace ESSystem;

[Guid("4F972C8F-0D47-4469-ABDA-C318CB45D7FB")]
[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
[ComImport]
public interface _ESAFPlans
{
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809347)]
	void conn([In][Out] ref CESType_ConnState st);

	/// <summary>
	/// Count is a 16-bit short, so it cannot report more than 32767.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809348)]
	short Count();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809349)]
	[return: MarshalAs(UnmanagedType.Struct)]
	object Remove([MarshalAs(UnmanagedType.Struct)][In] object index);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809350)]
	[return: MarshalAs(UnmanagedType.Interface)]
	ESAFPlan item([MarshalAs(UnmanagedType.Struct)][In] object index);

	/// <summary>
	/// The enumerator comes back as a bare IUnknown. This interface does not implement IEnumerable,
	/// so C# foreach cannot use it directly.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809351)]
	[return: MarshalAs(UnmanagedType.IUnknown)]
	object NewEnum();

	/// <summary>
	/// itm is an in/out interface reference, so the caller's variable may be replaced by the object
	/// the component returns.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809353)]
	void Add([In][Out][MarshalAs(UnmanagedType.Interface)] ref ESAFPlan itm);

	/// <summary>
	/// Both filters default to 0, so GetAll() needs no arguments.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809354)]
	bool GetAll([In] int AppId = 0, [In] int userId = 0);

	int errNumber { get; }
	string errDescription { get; }
}
