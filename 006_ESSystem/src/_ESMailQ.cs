/*
 * Declares the dual COM interface for a mail queue: connect, filter and page queued mail, push,
 * fetch or remove entries, and send or resend messages. Strings cross as BSTRs and VARIANT_BOOL
 * results arrive as bool. Parameters marked In and Out are passed by reference, so the COM side
 * can write back into them. Member order and DispIds must stay as the type library defines them.
 */
namespace ESSystem {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using ESCommon;
    
    /// <summary>
    /// _ESMailQ
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [Guid("701BB199-2A09-4E3B-B27B-0820AF60B1B7")]
    public interface _ESMailQ {
        
        [DispId(1610809348)]
        void conn([In()] [Out()] ref ESCommon.CESType_ConnState st);
        
        [DispId(1610809349)]
        void setFilter([In()] [Out()] ref CESType_mailFilter Filter);
        
        [DispId(1610809350)]
        [return: MarshalAs(UnmanagedType.Interface)]
        _IRecordset GetAll(
            [In()] CESEnum_mailState State, 
            [In()] [Optional()] [DefaultParameterValue(0)] int AppId, 
            [In()] [Optional()] [DefaultParameterValue(0)] int pageSize, 
            [In()] [Optional()] [DefaultParameterValue(0)] int pageNo, 
            [In()] [Out()] [Optional()] [DefaultParameterValue(0)] ref int rowCount, 
            [In()] [MarshalAs(UnmanagedType.BStr)] string sortName = "", 
            [In()] ESCommon.CESEnum_OrdType sortType = ESCommon.CESEnum_OrdType.OrdType_Asc);
        
        /// <summary>
        /// The mail struct is passed by reference, and the accessor is optional and passed in only.
        /// </summary>
        [DispId(1610809351)]
        bool push([In()] [Out()] ref CESType_mail sm, [In()] [Optional()] [MarshalAs(UnmanagedType.Interface)] _IDBAccessor dba);
        
        /// <summary>
        /// Returns a CESType_mail struct by value, so changes to the returned copy do not reach the
        /// COM object.
        /// </summary>
        [DispId(1610809352)]
        CESType_mail getTop();
        
        [DispId(1610809353)]
        bool Remove([In()] [MarshalAs(UnmanagedType.BStr)] string Id);
        
        [DispId(1610809354)]
        bool DeleteMailForWi(
            [In()] [MarshalAs(UnmanagedType.BStr)] string wiId, 
            [In()] [Optional()] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant()] _IDBAccessor dba);
        
        [DispId(1610809356)]
        bool SendOneMail(
            [In()] [MarshalAs(UnmanagedType.BStr)] string mailTo, 
            [In()] [MarshalAs(UnmanagedType.BStr)] string subject, 
            [In()] [MarshalAs(UnmanagedType.BStr)] string body);
        
        [DispId(1610809357)]
        bool sendWaitingEmail();
        
        /// <summary>
        /// AppId is optional and in/out with a default of 0. State is a short that defaults to 1
        /// through a C# optional value.
        /// </summary>
        [DispId(1610809358)]
        bool ClearSent([In()] [Out()] [Optional()] [DefaultParameterValue(0)] ref int AppId, [In()] short State = 1);
        
        /// <summary>
        /// sEmId is optional and in/out, so the COM method may write a new value back into the
        /// caller's string.
        /// </summary>
        [DispId(1610809359)]
        bool GetMailAtts([In()] [Out()] [Optional()] [DefaultParameterValue("")] [MarshalAs(UnmanagedType.BStr)] ref string sEmId);
        
        [DispId(1610809360)]
        bool Resend([In()] [MarshalAs(UnmanagedType.BStr)] string emIds);
    }
}
