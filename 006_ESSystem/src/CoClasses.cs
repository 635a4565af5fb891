// The coclass interfaces that 006's classes implement and its callers create (`new X()`), and the types that
// its interfaces name: each coclass interface carries its default interface's Guid. The [ComImport] classes
// cannot be created without COM, so the ones that a job creates name the managed stand-ins of stubs/ESSystem
// as their coclass.
using System.Runtime.InteropServices;
using ESSystem.StandIn;

namespace ESSystem
{
    [ComImport, Guid("897F1950-954D-46E6-AB6F-39AE26FB6E86"), CoClass(typeof(AFPlan))]
    public interface ESAFPlan : _ESAFPlan { }

    [ComImport, Guid("4F972C8F-0D47-4469-ABDA-C318CB45D7FB"), CoClass(typeof(AFPlans))]
    public interface ESAFPlans : _ESAFPlans { }

    [ComImport, Guid("5E375F16-AA38-458D-89B2-AB23483363CB"), CoClass(typeof(ImQueue))]
    public interface ESImQ : _ESImQ { }

    [ComImport, Guid("48FB5335-D8B8-4929-BC5E-B5951404D5FB"), CoClass(typeof(Licence))]
    public interface Reg : _Reg { }

    [ComImport, Guid("4D606FA3-44B0-4FBA-A285-117D2BC4B96B"), CoClass(typeof(ESBackupApplicationClass))]
    public interface ESBackupApplication : _ESBackupApplication { }

    [ComImport, Guid("B034307D-9CFA-47C3-9789-B4D0A41B4225"), CoClass(typeof(ESDataSourceClass))]
    public interface ESDataSource : _ESDataSource { }

    [ComImport, Guid("727D24D7-11CE-4B71-A342-E5FBF09DB58A"), CoClass(typeof(ESDataSourcesClass))]
    public interface ESDataSources : _ESDataSources { }

    [ComImport, Guid("D359445B-245C-4721-8E96-AE6470B95B85"), CoClass(typeof(ESLogsClass))]
    public interface ESLogs : _ESLogs { }

    [ComImport, Guid("701BB199-2A09-4E3B-B27B-0820AF60B1B7"), CoClass(typeof(ESMailQClass))]
    public interface ESMailQ : _ESMailQ { }

    [ComImport, Guid("A7EE9238-A5CD-4b59-A96F-9C7F10A35071"), CoClass(typeof(NFSServerInfoHelperClass))]
    public interface NFSServerInfoHelper : _NFSServerInfoHelper { }

    [ComImport, Guid("30E671BB-A8F0-4EDE-86A3-759ADC640803"), CoClass(typeof(NFSServersClass))]
    public interface NFSServers : _NFSServers { }

    /// <summary>One file server of NFSServers; 006 only passes it on.</summary>
    public interface NFSServer { }

    /// <summary>The schedule of an auto-fill plan (ESAFPlan.Schedule).</summary>
    public interface ESSchedule
    {
        /// <summary>Every cycleNum days, weeks or months.</summary>
        ESCommon.CESEnum_TimeUnit cycle { get; set; }
        int cycleNum { get; set; }
        /// <summary>Weekly: the days, "1,3" (1 Monday … 7 Sunday).</summary>
        string wks { get; set; }
        /// <summary>Monthly: the day of the month, 32 the last.</summary>
        int monthDay { get; set; }
        /// <summary>0 once a day at StartTime, 1 from StartTime every interval valUnit.</summary>
        int timesOneDay { get; set; }
        System.DateTime StartTime { get; set; }
        int interval { get; set; }
        ESCommon.CESEnum_TimeUnit valUnit { get; set; }
        string description { get; }
    }

    // Plain add_/remove_ methods, as __ESBackUp_EventProvider writes them (C# events there would not compile).
    public interface __ESBackUp_Event
    {
        void add_sendDBname(__ESBackUp_sendDBnameEventHandler handler);
        void remove_sendDBname(__ESBackUp_sendDBnameEventHandler handler);
    }
}
