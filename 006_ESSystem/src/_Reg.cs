/*
 * Declares a two-method dual COM interface. Each method takes a file name as a BSTR by value and
 * returns a bool, and the runtime forwards both calls to the COM object.
 */
namespace ESSystem
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("48FB5335-D8B8-4929-BC5E-B5951404D5FB")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    public interface _Reg
    {
        [DispId(1610809360)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool makeApply([In, MarshalAs(UnmanagedType.BStr)] string fileName);
        [DispId(1610809361)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool ImportLicFile([In, MarshalAs(UnmanagedType.BStr)] string licFile);
    }
}
