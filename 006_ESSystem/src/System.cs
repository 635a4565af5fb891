/*
 * Declares the COM interop surface for a set of native components. A sink class forwards a native
 * sendDBname callback to a managed delegate. Enums and structs give the codes and record layouts
 * that cross the COM boundary. Two imported classes expose the native objects' methods and
 * properties as extern members that the runtime dispatches to the COM object. Field order,
 * packing, marshaling attributes and DispIds here must match the native type library, or calls and
 * records will be misread.
 */
namespace ESSystem
{

	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class __ESBackUp_SinkHelper : __ESBackUp
	{
		/// <summary>
		/// A null value means no subscriber, and sendDBname then does nothing.
		/// </summary>
		public __ESBackUp_sendDBnameEventHandler m_sendDBnameDelegate;
		/// <summary>
		/// The constructor sets this to zero and nothing in this class reads it.
		/// </summary>
		public int m_dwCookie;

		/// <summary>
		/// Forwards both arguments unchanged to the stored delegate.
		/// </summary>
		public void sendDBname(short a, string b)
		{
			// Copying the field to a local first means the null check and the call use the same
			// reference, so clearing the field between them cannot cause a NullReferenceException.
			__ESBackUp_sendDBnameEventHandler dBnameEventHandler = this.m_sendDBnameDelegate;
			if (dBnameEventHandler == null)
			{
				return;
			}
			dBnameEventHandler(a, b);
		}

		/// <summary>
		/// Being internal, only code in this assembly can create the sink. It starts with no
		/// delegate, so early callbacks are ignored.
		/// </summary>
		internal __ESBackUp_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_sendDBnameDelegate = null;
		}
	}
	[Guid("7A504F52-0333-453F-83AE-D1CD8876868C")]
	public enum CESENUM_SysOpInterval
	{
		/// <summary>
		/// Numbering starts at 1, so the later members run 2 through 6 and eSysOpMakeNotice equals
		/// 6.
		/// </summary>
		eSysOpDelSession = 1,
		eSysOpSetLock,
		eSysOpAutoSubmit,
		eSysOpSendSms,
		eSysOpSendMail,
		eSysOpMakeNotice
	}
	[Guid("6AD3312D-B4FD-4E52-A4BF-FB4EB3D56B43")]
	public enum CESENum_AclType
	{
		creDir = 1,
		downLoadFile,
		downloadFolder,
		upLoadFile,
		uploadFolder
	}
	[Guid("DA5AFECB-2AE7-42BE-9038-4E280E0C110F")]
	public enum CESEnum_AutoTaskType
	{
		/// <summary>
		/// The values start at 2, not 0 or 1. qry has no explicit value and so follows delData as
		/// 5.
		/// </summary>
		BackupDB = 2,
		autoFill = 3,
		delData = 4,
		qry
	}

	[Guid("9E7ACAF0-4B6F-408C-951A-745FFA46AFF9")]
	public enum CESEnum_DBTransType
	{
		/// <summary>
		/// No explicit values, so these are 0, 1 and 2 in declaration order.
		/// </summary>
		notUseTrans,
		localTrans,
		distributedTrans
	}
	[Guid("482AE5B7-AF92-4AA7-A645-7F2DBD193372")]
	public enum CESEnum_DsType
	{
		appDb,
		ForeignDB,
		apphisdb
	}
	[Guid("AEE2FDC3-95BB-4B10-B021-CEF65949DC14")]
	public enum CESEnum_KeepTime
	{
		isHour,
		isDay
	}
	[Guid("633808AB-351E-4403-B0D2-26341DEE0C97")]
	public enum CESEnum_ModemType
	{
		isGSM,
		isCDMA
	}
	[Guid("5D003063-20E1-44FF-BBA8-AA9ADC983C4E")]
	public enum CESEnum_NavigationType
	{
		/// <summary>
		/// Values run from 1 to 5, ending with BWAuto at 5. Zero matches no member.
		/// </summary>
		BW = 1,
		RW,
		BWAll,
		RWAll,
		BWAuto
	}
	[Guid("ED17C732-41AA-4158-AAF0-66D525FA2851")]
	public enum CESEnum_SmState
	{
		/// <summary>
		/// Starting at 1 makes smRecv 4 and leaves 0 without a name. Zero is the value of a fresh
		/// CESType_SmSend.State.
		/// </summary>
		smwait = 1,
		smSucc,
		smFail,
		smRecv
	}
	[Guid("449BDDD8-D096-4DB2-AFB9-AD3784767831")]
	public enum CESEnum_SmType
	{
		smWi = 1,
		smDm,
		smQuery,
		smQryRmd,
		smVerify
	}
	[Guid("D52349FE-F63C-451D-85A0-18D9DC5598BF")]
	public enum CESEnum_mailState
	{
		/// <summary>
		/// Unlike CESEnum_SmState, this starts at 0, so a default-initialised CESType_mail.State is
		/// mailWait.
		/// </summary>
		mailWait,
		mailSucc,
		mailFail
	}
	[Guid("D27A25F0-71F0-412A-B1E9-E7FFE9145E04")]
	public enum CESEnum_mailType
	{
		emUnknow,
		emWi,
		emDm,
		emRegReply,
		emQryRmd
	}
	/// <summary>
	/// Sequential layout with 4-byte packing and BSTR strings fixes the record's byte layout.
	/// Reordering, retyping or inserting fields changes what the native side reads.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("664640FD-BFBA-4AFD-922E-FD9D5D1B7FDA")]
	public struct CESType_FilterSmQ
	{
		public CESEnum_SmState State;
		[MarshalAs(UnmanagedType.BStr)]
		public string Ids;
		[MarshalAs(UnmanagedType.BStr)]
		public string senderNumber;
		[MarshalAs(UnmanagedType.BStr)]
		public string receiverNumber;
		public DateTime StartTime;
		public DateTime endTime;
		[MarshalAs(UnmanagedType.BStr)]
		public string content;
		public short AppId;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("C10CB7B7-0A75-4C72-BF61-CCAD9A3627FF")]
	public struct CESType_FilterSysLog
	{
		public DateTime startDate;
		public DateTime endDate;
		[MarshalAs(UnmanagedType.BStr)]
		public string Desc;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("3BDD7057-C67F-4AF2-89FB-ED71D18E8E48")]
	public struct CESType_FolderFilter
	{
		public int serverId;
		[MarshalAs(UnmanagedType.BStr)]
		public string serverName;
		[MarshalAs(UnmanagedType.BStr)]
		public string ExceptNames;
		/// <summary>
		/// Declared as short next to the int fields, so changing its type shifts every later
		/// field's offset.
		/// </summary>
		public short noUse;
		public short isHostDir;
		public int AppId;
	}
	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("DD7C49FC-A957-4842-812E-43B9B9775E0E")]
	public struct CESType_Im
	{
		[MarshalAs(UnmanagedType.BStr)]
		public string Id;
		public int taskId;
		[MarshalAs(UnmanagedType.BStr)]
		public string body;
		public short AppId;
		public int userId;
	}
	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("2261733A-367D-45A1-901B-A4E34582F38B")]
	public struct CESType_NFSFolder
	{
		public int FolderId;
		[MarshalAs(UnmanagedType.BStr)]
		public string FolderName;
		[MarshalAs(UnmanagedType.BStr)]
		public string path;
		[MarshalAs(UnmanagedType.BStr)]
		public string serverName;
		public int serverId;
		[MarshalAs(UnmanagedType.BStr)]
		public string ip;
		public short port;
		public short useFor;
		public short DftAttSpace;
	}
	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("7D1A22B8-5B24-4F9F-A354-A2B7D6E9CCAE")]
	public struct CESType_NFSServerInfo
	{
		/// <summary>
		/// Ids, ports and sizes in this struct are typed differently from CESType_NFSFolder, where
		/// serverId and FolderId are ints, so values cannot be copied between the two without
		/// conversion.
		/// </summary>
		[MarshalAs(UnmanagedType.BStr)]
		public string serverId;
		[MarshalAs(UnmanagedType.BStr)]
		public string server;
		[MarshalAs(UnmanagedType.BStr)]
		public string AppId;
		[MarshalAs(UnmanagedType.BStr)]
		public string AppName;
		[MarshalAs(UnmanagedType.BStr)]
		public string ip;
		public int port;
		[MarshalAs(UnmanagedType.BStr)]
		public string FolderId;
		[MarshalAs(UnmanagedType.BStr)]
		public string FolderName;
		[MarshalAs(UnmanagedType.BStr)]
		public string path;
		public short useFor;
		public short DftAttSpace;
		[MarshalAs(UnmanagedType.BStr)]
		public string folderSize;
		[MarshalAs(UnmanagedType.BStr)]
		public string db;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("0180A0FC-EE49-4D38-9289-358D4685311D")]
	public struct CESType_SmRecv
	{
		[MarshalAs(UnmanagedType.BStr)]
		public string Id;
		[MarshalAs(UnmanagedType.BStr)]
		public string RecvTime;
		[MarshalAs(UnmanagedType.BStr)]
		public string MobilePhone;
		[MarshalAs(UnmanagedType.BStr)]
		public string SmText;
		[MarshalAs(UnmanagedType.BStr)]
		public string PDU;
		/// <summary>
		/// State here is a plain short, not CESEnum_SmState as in CESType_SmSend.
		/// </summary>
		public short State;
		public int AppId;
		public int cmdId;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("22453B00-484B-4BFC-AED7-FBEC206ED4EE")]
	public struct CESType_SmSend
	{
		[MarshalAs(UnmanagedType.BStr)]
		public string Id;
		public DateTime CreTime;
		[MarshalAs(UnmanagedType.BStr)]
		public string MobilePhone;
		public CESEnum_SmType SmType;
		[MarshalAs(UnmanagedType.BStr)]
		public string SmText;
		public int AppId;
		public int userId;
		public short Pri;
		[MarshalAs(UnmanagedType.BStr)]
		public string RelaId;
		public CESEnum_SmState State;
		public DateTime SendTime;
		public short ErrCount;
		[MarshalAs(UnmanagedType.BStr)]
		public string errDesc;
		[MarshalAs(UnmanagedType.BStr)]
		public string userName;
	}
	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("C25694CC-4EF0-4BC4-ACEF-BF693DD1C3F9")]
	public struct CESType_mail
	{
		[MarshalAs(UnmanagedType.BStr)]
		public string Id;
		public CESEnum_mailType emType;
		[MarshalAs(UnmanagedType.BStr)]
		public string mailTo;
		[MarshalAs(UnmanagedType.BStr)]
		public string subject;
		[MarshalAs(UnmanagedType.BStr)]
		public string body;
		public CESEnum_mailState State;
		public short AppId;
		[MarshalAs(UnmanagedType.BStr)]
		public string wiId;
	}
	[StructLayout(LayoutKind.Sequential, Pack = 4)]
	[Guid("8B3B31E2-E7CF-4507-83D4-FAD47308A284")]
	public struct CESType_mailFilter
	{
		public DateTime startDate;
		public DateTime endDate;
		[MarshalAs(UnmanagedType.BStr)]
		public string mailTo;
		[MarshalAs(UnmanagedType.BStr)]
		public string subject;
		[MarshalAs(UnmanagedType.BStr)]
		public string body;
	}
	/// <summary>
	/// Marked ComImport, so creating an instance activates the native class registered under this
	/// GUID. Every extern member is carried out by that COM object, not by managed code.
	/// </summary>
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	[Guid("087E48ED-4E6B-4B66-8A4D-AE324E7864B5")]
	[ClassInterface(ClassInterfaceType.None)]
	public class ESAFPlanClass : _ESAFPlan, ESAFPlan
	{
		/// <summary>
		/// The state struct is passed in and copied back after the call, so changes the native side
		/// makes show up in the caller's variable.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809355)]
		public virtual extern void conn([In][Out] ref ESCommon.CESType_ConnState st);
		/// <summary>
		/// Omitted arguments use the defaults declared here.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809356)]
		public virtual extern bool GetOne([In] short KeyName = 0, [MarshalAs(UnmanagedType.BStr)][In] string keyValue = "");
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809358)]
		public virtual extern bool refreshSche();
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809360)]
		public virtual extern bool Save();
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809361)]
		public virtual extern bool Delete();
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809362)]
		public virtual extern bool Exec();
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809366)]
		public virtual extern bool checkUnique([MarshalAs(UnmanagedType.BStr)][In] string Name);
		/// <summary>
		/// Extern property accessors with no DispId attribute. Their binding comes from the
		/// implemented interfaces.
		/// </summary>
		public virtual extern int Id { get; set; }
		public virtual extern string Name { get; set; }
		public virtual extern int AppId { get; set; }
		public virtual extern int userId { get; set; }
		public virtual extern string RtIds { get; set; }
		/// <summary>
		/// RtNames, Schedule and the two error properties have only getters here, so managed code
		/// cannot assign them through this class.
		/// </summary>
		public virtual extern string RtNames { get; }
		public virtual extern ESSchedule Schedule { get; }
		public virtual extern int errNumber { get; }
		public virtual extern string errDescription { get; }
	}
	[ComImport]
	[Guid("2ECFF801-2817-4159-B556-EA22DB964FE8")]
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class ESAFPlansClass : _ESAFPlans, ESAFPlans
	{
		/// <summary>
		/// Same in/out connection-state handoff as ESAFPlanClass.conn.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809347)]
		public virtual extern void conn([In][Out] ref ESCommon.CESType_ConnState st);
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809348)]
		public virtual extern short Count();
		/// <summary>
		/// The index is marshaled as a VARIANT, so the caller picks its type and the native object
		/// interprets it. The result comes back as a VARIANT too.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809349)]
		[return: MarshalAs(UnmanagedType.Struct)]
		public virtual extern object Remove([MarshalAs(UnmanagedType.Struct)][In] object index);
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809350)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ESAFPlan item([MarshalAs(UnmanagedType.Struct)][In] object index);
		/// <summary>
		/// Returns the native enumerator as a raw IUnknown, which the caller must query for an
		/// enumeration interface.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809351)]
		[return: MarshalAs(UnmanagedType.IUnknown)]
		public virtual extern object NewEnum();
		/// <summary>
		/// Passed by reference in both directions, so the native side may replace the caller's
		/// ESAFPlan reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809353)]
		public virtual extern void Add([MarshalAs(UnmanagedType.Interface)][In][Out] ref ESAFPlan itm);
		/// <summary>
		/// Both filters default to 0 when omitted.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809354)]
		public virtual extern bool GetAll([In] int AppId = 0, [In] int userId = 0);
		public virtual extern int errNumber { get; }
		public virtual extern string errDescription { get; }
	}
}
