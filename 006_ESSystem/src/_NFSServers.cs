/*
 * Declares a dual COM interface over a collection of NFSServer items. It also has a parallel set
 * of allApps_ methods with their own add, look-up, count, clear and remove. Because it inherits
 * IEnumerable and exposes the standard new-enum member, C# foreach can walk the COM collection
 * directly. Items are added as interface pointers, while most look-ups take a VARIANT index, so
 * the COM side decides which key types it accepts.
 */
namespace ESSystem
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using VBA;
    using Scripting;
    using ESCommon;
    
    
    [ComImport()]
    [Guid("30E671BB-A8F0-4EDE-86A3-759ADC640803")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    public interface _NFSServers : IEnumerable
    {
        [DispId(1610809347)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Connect([In] [Out] ref CESType_ConnState st);
        [DispId(1610809348)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Add([In, MarshalAs(UnmanagedType.Interface)] NFSServer itm);
        /// <summary>
        /// The index is a VARIANT passed by reference, so the COM object may accept more than one
        /// kind of key and may write back to it.
        /// </summary>
        [DispId(1610809349)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ESSystem.NFSServer item([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object index);
        [DispId(1610809350)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int Count();
        /// <summary>
        /// Dispatch ID -4 marks this member as the collection enumerator. The custom marshaler
        /// wraps the returned IEnumVARIANT as a managed IEnumerator, and TypeLibFunc 64 hides the
        /// member from type-library browsers.
        /// </summary>
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [TypeLibFunc(64)]
        IEnumerator GetEnumerator();
        [DispId(1610809351)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Clear();
        [DispId(1610809352)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void allApps_Add([In, MarshalAs(UnmanagedType.Interface)] ESSystem.NFSServer itm);
        /// <summary>
        /// Looks up an item by a name passed as a BSTR, not by the VARIANT index that allApps_Item
        /// takes.
        /// </summary>
        [DispId(1610809353)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ESSystem.NFSServer allApps_ItemByName([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(1610809354)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ESSystem.NFSServer allApps_Item([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object index);
        [DispId(1610809355)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int allApps_Count();
        [DispId(1610809356)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void allApps_Clear();
        [DispId(1610809357)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void allApps_Remove([In, MarshalAs(UnmanagedType.BStr)] string Name);
        /// <summary>
        /// Unlike item, Remove takes its index by value, so nothing is written back.
        /// </summary>
        [DispId(1610809358)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Remove([In, MarshalAs(UnmanagedType.Struct)] object index);
        /// <summary>
        /// The dispatch IDs here must match the COM object exactly. The sequence skips one number
        /// between Remove and GetAll, so do not renumber these members.
        /// </summary>
        [DispId(1610809360)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetAll();
        [DispId(1610809361)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetAllAppsServers();
    }
}
