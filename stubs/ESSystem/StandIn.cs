// Stand-in for the objects of the product's system-administration COM server (ESSystem) that a job creates:
// the auto-fill plans and their schedules, the IM queue, and the licence registration. They do the work on
// the engine stand-in's store (stubs/ESEngine, through ESCommon.DBPubClass.CreateDBA). They and 006's
// interop need each other (006's coclass interfaces name them, they implement 006's interfaces), so they
// compile into 006's assembly, in the namespace ESSystem.StandIn.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using ESCommon;

namespace ESSystem.StandIn
{
    /// <summary>What each stand-in object has: its connection, the store and the last error.</summary>
    public abstract class ServerObject
    {
        protected CESType_ConnState m_state;

        public int errNumber { get; private set; }
        public string errDescription { get; private set; } = "";

        public void conn(ref CESType_ConnState st) { m_state = st; }

        protected bool Fail(int code, string text)
        {
            errNumber = unchecked((int)0x80040000) + code;
            errDescription = text;
            return false;
        }

        /// <summary>True when the connection's server session is open; else error 3859.</summary>
        protected bool InSession()
        {
            errNumber = 0;
            errDescription = "";
            if (!string.IsNullOrEmpty(m_state.sesId) &&
                Query("select 1 from es_session where sesId=@s and endTime is null", Col("s", m_state.sesId)).Count > 0) return true;
            return Fail(3859, "The session has ended or was never opened.");
        }

        protected static CESType_dbCol Col(string name, object value) => new CESType_dbCol { Name = name, Value = value };

        /// <summary>The rows of a query on the store, each a dictionary of its columns.</summary>
        protected List<Dictionary<string, object>> Query(string sql, params CESType_dbCol[] cols)
        {
            IDBAccessor dba = new DBPubClass().CreateDBA(m_state);
            try
            {
                var rows = new List<Dictionary<string, object>>();
                for (IRecordset r = dba.ExecQuery(sql, cols); !r.EOF; r.moveNext())
                {
                    var row = new Dictionary<string, object>();
                    for (int i = 0; i < r.FieldCount; i++) row[r.FieldName(i)] = r.Fields(i);
                    rows.Add(row);
                }
                return rows;
            }
            finally { dba.CloseConn(); }
        }

        protected void Exec(string sql, params CESType_dbCol[] cols)
        {
            IDBAccessor dba = new DBPubClass().CreateDBA(m_state);
            try { dba.ExecSql(sql, cols); }
            finally { dba.CloseConn(); }
        }
    }

    /// <summary>The schedule of a plan: when it runs, and its description in words.</summary>
    public class Schedule : ESSchedule
    {
        public CESEnum_TimeUnit cycle { get; set; }
        public int cycleNum { get; set; } = 1;
        public string wks { get; set; } = "";
        public int monthDay { get; set; }
        public int timesOneDay { get; set; }
        public DateTime StartTime { get; set; }
        public int interval { get; set; }
        public CESEnum_TimeUnit valUnit { get; set; } = CESEnum_TimeUnit.Esp_Minute;

        static readonly string[] Days = { "", "一", "二", "三", "四", "五", "六", "日" };

        /// <summary>E.g. "每2周的周一、周三 08:30", "每月最后一天 从08:00起每30分钟".</summary>
        public string description
        {
            get
            {
                string every = "每" + (cycleNum > 1 ? cycleNum.ToString(CultureInfo.InvariantCulture) : "");
                string when;
                switch (cycle)
                {
                    case CESEnum_TimeUnit.Esp_Week:
                        when = every + "周的" + string.Join("、", (wks ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                            .Select(d => "周" + Days[int.Parse(d, CultureInfo.InvariantCulture)]));
                        break;
                    case CESEnum_TimeUnit.Esp_Month:
                        when = every + (cycleNum > 1 ? "个" : "") + "月" + (monthDay >= 32 ? "最后一天" : monthDay + "日");
                        break;
                    default:
                        when = every + "天";
                        break;
                }
                string time = StartTime.ToString("HH:mm", CultureInfo.InvariantCulture);
                if (timesOneDay == 0) return when + " " + time;
                return when + " 从" + time + "起每" + interval + (valUnit == CESEnum_TimeUnit.Esp_Hour ? "小时" : "分钟");
            }
        }
    }

    /// <summary>An auto-fill plan (es_afplan): a user's templates that are filled on a schedule.</summary>
    public class AFPlan : ServerObject, ESAFPlan
    {
        public int Id { get; set; }
        public string Name { get; set; } = "";
        public int AppId { get; set; }
        public int userId { get; set; }
        public string RtIds { get; set; } = "";
        public ESSchedule Schedule { get; private set; } = new Schedule();

        /// <summary>The names of RtIds' templates (es_rt), in their order.</summary>
        public string RtNames
        {
            get
            {
                var names = new List<string>();
                foreach (string id in (RtIds ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                    names.AddRange(Query("select name from es_rt where id=@id", Col("id", id)).Select(r => (string)r["name"]));
                return string.Join(",", names);
            }
        }

        internal void Load(Dictionary<string, object> r)
        {
            Id = Convert.ToInt32(r["id"]);
            Name = (string)r["name"];
            AppId = Convert.ToInt32(r["appId"]);
            userId = Convert.ToInt32(r["userId"]);
            RtIds = (string)r["rtIds"];
            Schedule = new Schedule
            {
                cycle = (CESEnum_TimeUnit)Convert.ToInt32(r["cycle"]),
                cycleNum = Convert.ToInt32(r["cycleNum"]),
                wks = (string)r["wks"],
                monthDay = Convert.ToInt32(r["monthDay"]),
                timesOneDay = Convert.ToInt32(r["timesOneDay"]),
                StartTime = DateTime.ParseExact((string)r["startTime"], "HH:mm", CultureInfo.InvariantCulture),
                interval = Convert.ToInt32(r["interval"]),
                valUnit = (CESEnum_TimeUnit)Convert.ToInt32(r["valUnit"]),
            };
        }

        internal void SetState(CESType_ConnState st) { m_state = st; }

        /// <summary>KeyName 1: keyValue is the plan's id.</summary>
        public bool GetOne(short KeyName = 0, string keyValue = "")
        {
            if (!InSession()) return false;
            var rows = Query("select * from es_afplan where id=@id", Col("id", keyValue));
            if (rows.Count == 0) return Fail(54710, "The auto-fill plan " + keyValue + " does not exist.");
            Load(rows[0]);
            return true;
        }

        /// <summary>False (errNumber 0) when another plan has the name.</summary>
        public bool checkUnique(string Name)
        {
            if (!InSession()) return false;
            return Query("select 1 from es_afplan where name=@n and id<>@id", Col("n", Name), Col("id", Id)).Count == 0;
        }

        /// <summary>Adds the plan (Id 0) or updates it.</summary>
        public bool Save()
        {
            if (!InSession()) return false;
            if (string.IsNullOrEmpty(Name)) return Fail(54711, "The plan has no name.");
            if (!checkUnique(Name)) return Fail(54709, "The name " + Name + " is taken.");
            ESSchedule s = Schedule;
            var cols = new[] { Col("id", Id == 0 ? null : (object)Id), Col("appId", AppId), Col("userId", userId), Col("name", Name), Col("rtIds", RtIds ?? ""),
                Col("cycle", (int)s.cycle), Col("cycleNum", s.cycleNum), Col("wks", s.wks ?? ""), Col("monthDay", s.monthDay), Col("timesOneDay", s.timesOneDay),
                Col("startTime", s.StartTime.ToString("HH:mm", CultureInfo.InvariantCulture)), Col("interval", s.interval), Col("valUnit", (int)s.valUnit) };
            Exec("insert or replace into es_afplan (id, appId, userId, name, rtIds, cycle, cycleNum, wks, monthDay, timesOneDay, startTime, interval, valUnit) " +
                 "values (@id, @appId, @userId, @name, @rtIds, @cycle, @cycleNum, @wks, @monthDay, @timesOneDay, @startTime, @interval, @valUnit)", cols);
            if (Id == 0) Id = Convert.ToInt32(Query("select max(id) as id from es_afplan where name=@n", Col("n", Name))[0]["id"]);
            return true;
        }

        public bool Delete()
        {
            if (!InSession()) return false;
            if (Query("select 1 from es_afplan where id=@id", Col("id", Id)).Count == 0) return Fail(54710, "The auto-fill plan " + Id + " does not exist.");
            Exec("delete from es_afplan where id=@id", Col("id", Id));
            return true;
        }

        /// <summary>Running a plan, and its next run times, need workbooks, which the engine stand-in does not hold.</summary>
        public bool Exec() => NotHeld();
        public bool refreshSche() => NotHeld();

        bool NotHeld() => Fail(24690, "The engine stand-in holds no workbooks, cases or work item data yet.");
    }

    /// <summary>The auto-fill plans of an application and user; item is 1-based.</summary>
    public class AFPlans : ServerObject, ESAFPlans
    {
        readonly List<ESAFPlan> m_items = new List<ESAFPlan>();

        /// <summary>0 for AppId or userId: any.</summary>
        public bool GetAll(int AppId = 0, int userId = 0)
        {
            m_items.Clear();
            if (!InSession()) return false;
            foreach (var r in Query("select * from es_afplan where (@a=0 or appId=@a) and (@u=0 or userId=@u) order by id", Col("a", AppId), Col("u", userId)))
            {
                var p = new AFPlan();
                p.SetState(m_state);
                p.Load(r);
                m_items.Add(p);
            }
            return true;
        }

        public short Count() => (short)m_items.Count;
        public ESAFPlan item(object index) => m_items[Convert.ToInt32(index) - 1];
        public void Add(ref ESAFPlan itm) => m_items.Add(itm);

        public object Remove(object index)
        {
            ESAFPlan p = item(index);
            m_items.Remove(p);
            return p;
        }

        public object NewEnum() => m_items.GetEnumerator();
    }

    /// <summary>The IM queue (es_imq) that the application server reads.</summary>
    public class ImQueue : ServerObject, ESImQ
    {
        public bool push(ref CESType_Im Im, _IDBAccessor dba = null)
        {
            Exec("insert into es_imq (fromId, taskId, body, appId, userId, creTime) values (@f, @t, @b, @a, @u, @c)", Col("f", Im.Id ?? ""),
                Col("t", Im.taskId), Col("b", Im.body ?? ""), Col("a", (int)Im.AppId), Col("u", Im.userId), Col("c", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")));
            return true;
        }
    }

    /// <summary>The licence registration: the stand-in holds no licence server, so it always refuses.</summary>
    public class Licence : Reg
    {
        public bool makeApply(string fileName) => false;
        public bool ImportLicFile(string licFile) => false;
    }
}
