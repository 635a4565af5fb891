/*
 * Declares a dispatch-only COM interface with one callback method, sendDBname. It also declares a
 * managed delegate with matching parameters, so that callback can be handled as a .NET event.
 */
namespace ESSystem
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [Guid("56E4E11F-8B46-41ED-B08C-F86AE3EAA971")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    public interface __ESBackUp
    {
        [PreserveSig]
        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void sendDBname([In] short index, [In, MarshalAs(UnmanagedType.BStr)] string db);
    }
    
    /// <summary>
    /// ComVisible(false) keeps this handler type out of COM, so only managed code sees it.
    /// </summary>
    [ComVisible(false)]
    public delegate void __ESBackUp_sendDBnameEventHandler([In] short index, [In, MarshalAs(UnmanagedType.BStr)] string db);
}
