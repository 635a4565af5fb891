/*
 * Declares a creatable COM class with two extern methods, makeApply and ImportLicFile. Each takes
 * a file path as an in-only BSTR and returns a bool, and the registered COM class does the work.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ESSystem;

[Guid("F5EABDBE-8CB6-4A6C-8C02-A7AB4A948A9D")]
[TypeLibType(TypeLibTypeFlags.FCanCreate)]
[ClassInterface(ClassInterfaceType.None)]
[ComImport]
public class RegClass : _Reg, Reg
{
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809360)]
	public virtual extern bool makeApply([MarshalAs(UnmanagedType.BStr)][In] string fileName);

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809361)]
	public virtual extern bool ImportLicFile([MarshalAs(UnmanagedType.BStr)][In] string licFile);
}
