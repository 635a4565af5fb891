/*
 * Declares the hidden dual COM interface for one plan. Its methods connect, load one plan by key,
 * refresh its schedule, save, delete, execute and check a name, and each returns a bool. Its
 * properties cover ids, template ids and names, the schedule and the last error. Being dual, it
 * can be called through its vtable or late-bound by DispId.
 */
using System;
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using ESCommon;

namespace ESSystem;

[Guid("897F1950-954D-46E6-AB6F-39AE26FB6E86")]
[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
[ComImport]
public interface _ESAFPlan
{
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809355)]
	void conn([In][Out] ref CESType_ConnState st);

	/// <summary>
	/// Both parameters have defaults, so GetOne() can be called with no arguments.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809356)]
	bool GetOne([In] short KeyName = 0, [MarshalAs(UnmanagedType.BStr)][In] string keyValue = "");

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809358)]
	bool refreshSche();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809360)]
	bool Save();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809361)]
	bool Delete();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809362)]
	bool Exec();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809366)]
	bool checkUnique([MarshalAs(UnmanagedType.BStr)][In] string Name);

	int Id { get; set; }
	string Name { get; set; }
	int AppId { get; set; }
	int userId { get; set; }
	/// <summary>The plan's templates, "id1,id2"; RtNames are their names in the same order.</summary>
	string RtIds { get; set; }
	/// <summary>
	/// RtNames, Schedule and the two error fields declare no setter, so they are read-only through
	/// this interface.
	/// </summary>
	string RtNames { get; }
	ESSchedule Schedule { get; }
	int errNumber { get; }
	string errDescription { get; }
}
