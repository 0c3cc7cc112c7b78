/*
 * Runs the calendar driver against a real SQL Server database and a calendar control object, the
 * way the front end uses it. Seed fills the database once per process. AttachWithWeek then creates
 * the driver through its ProgId attribute, records every driver event as a string, attaches a
 * control and shows a week. Each test acts on the control and checks three things: the recorded
 * events, the control's state, and the SQL text the server appended to its log after a LogMark
 * taken before the action. Asset names carry a random per-run tag, so rows that earlier runs left
 * in the same database have different names.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using GarnoLin;
using GarnoLin.Data;
using XtremeCalendarControl;
using Xunit;

namespace GarnoLin.Tests
{
    /// <summary>
    /// GarnoLin.CalendarDriver as the front end drives it: created by ProgId, handed the calendar
    /// control (the stand-in in stubs/XtremeCalendarControl) and a date block, against the SQL Server
    /// stand-in (stubs/SqlServer, started by test.sh).
    /// </summary>
    public class CalendarDriverTests
    {
        // The SQL Server stand-in: see stubs/SqlServer (serve.sh).
        const string Server = "127.0.0.1,14330";
        const string DatabaseName = "GarnoLinTests";
        /// <summary>
        /// The server's log file. LogMark and LogSince read it by byte offset, so a test sees only
        /// the statements issued after its mark.
        /// </summary>
        static readonly string SqlLog = Path.Combine(RepoRoot(), "stubs", "SqlServer", "run", "sqlserver.log");
        /// <summary>
        /// Given to the driver, which opens its own connection. Exec reaches the same server and
        /// database through SqlClient.
        /// </summary>
        static readonly string Odbc = "Driver={SQL Server};Server=" + Server + ";Database=" + DatabaseName + ";Uid=sa;Pwd=sa";

        /// <summary>
        /// Format "N" has no hyphens, so this is eight hex digits, fresh each time the process
        /// starts.
        /// </summary>
        static readonly string Run = Guid.NewGuid().ToString("N").Substring(0, 8);
        static readonly string AssetA = "Truck A " + Run, AssetB = "Truck B " + Run;
        static readonly string AssetC = "Truck C " + Run;
        static readonly Guid AssetAId = Guid.NewGuid(), AssetBId = Guid.NewGuid(), AssetCId = Guid.NewGuid();
        /// <summary>
        /// Every time used in the tests is an hour or day offset from this value.
        /// </summary>
        static readonly DateTime Monday = new DateTime(2026, 12, 14);
        /// <summary>
        /// Static and unsynchronised, which relies on xUnit running the tests of one class one
        /// after another.
        /// </summary>
        static bool seeded;

        static string RepoRoot()
        {
            // Walks up from the output directory until it reaches the folder holding
            // Directory.Build.props. If no parent has it, GetDirectoryName yields null and
            // Path.Combine throws.
            string d = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(d, "Directory.Build.props"))) d = Path.GetDirectoryName(d);
            return d;
        }

        static void Exec(string sql, params object[] values) { ExecIn(DatabaseName, sql, values); }

        static void ExecIn(string database, string sql, params object[] values)
        {
            using (var c = new SqlConnection("Data Source=" + Server + ";Initial Catalog=" + database + ";User ID=sa;Password=sa"))
            using (var cmd = new SqlCommand(sql, c))
            {
                for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("@p" + i, values[i]);
                c.Open();
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// The create statements swallow SqlException, so a database, table or procedure left by an
        /// earlier run is reused. The inserts are not guarded: each run adds its own rows under its
        /// fresh ids and tagged names.
        /// </summary>
        static void Seed()
        {
            if (seeded) return;
            // The tables the driver reads, in the columns it uses (as 004_UpgradeDatabase defines them).
            foreach (string sql in new[] { "create database " + DatabaseName })
                try { ExecIn("master", sql); } catch (SqlException) { }
            foreach (string sql in new[] { "create table dbo.tblAssets (AssetID uniqueidentifier not null, AName nvarchar(50) null)",
                "create table dbo.tblSetupSchedulerColor (ColorType smallint not null, ColorKey nvarchar(255) not null, ColorValue int not null)",
                "create table dbo.tblSetupScheduler (SqlCmdTimeoutSec int null)",
                // The rows uspGetScheduler gives, in the columns EventData reads, for the assets asked for.
                "create table dbo.tblSchedulerRows (CustomerID uniqueidentifier null, EventID uniqueidentifier null, SchedUser nvarchar(50) null, " +
                    "SchedStart datetime null, SchedEnd datetime null, SchedUserId int null, SchedCallAhead bit null, SchedConfirmed bit null, " +
                    "SchedColor int null, SchedColorCategory nvarchar(50) null, CListID nvarchar(50) null, RecordType smallint null, " +
                    "CSPostalCode nvarchar(50) null, CFullName nvarchar(50) null, UFullName nvarchar(50) null, CName nvarchar(50) null, " +
                    "CPhone nvarchar(50) null, CSCity nvarchar(50) null, SchedRecur smallint null, JobType int null, CClass nvarchar(50) null, " +
                    "CTypeRef nvarchar(50) null, CJobTypeRef nvarchar(50) null, CLocation nvarchar(50) null, CSState nvarchar(50) null, " +
                    "CMapCode nvarchar(50) null, Body nvarchar(50) null, Subject nvarchar(50) null, Location nvarchar(50) null, Locked bit null, " +
                    "AssetID uniqueidentifier null, Countof int null, Total money null, NonTaxableAmount money null, TaxableAmount money null, " +
                    "Linked bit null, TimeStampValue nvarchar(50) null)",
                "create procedure dbo.uspGetScheduler @StartDate datetime, @EndDate datetime, @TechString nvarchar(4000) = null, " +
                    "@AssetsString nvarchar(4000) = null, @ColorByTimestamp int = 0 as " +
                    "select * from dbo.tblSchedulerRows where charindex(convert(nvarchar(36), AssetID), @AssetsString) > 0" })
                try { Exec(sql); } catch (SqlException) { }
            Exec("insert into dbo.tblAssets (AssetID, AName) values (@p0, @p1)", AssetAId, AssetA);
            Exec("insert into dbo.tblAssets (AssetID, AName) values (@p0, @p1)", AssetBId, AssetB);
            Exec("insert into dbo.tblAssets (AssetID, AName) values (@p0, @p1)", AssetCId, AssetC);
            // A booking of the third asset from Monday 08:00 to Tuesday 09:30.
            Exec("insert into dbo.tblSchedulerRows (CustomerID, EventID, SchedStart, SchedEnd, JobType, CListID, AssetID) values (@p0, @p1, @p2, @p3, 1, 'C25', @p4)",
                Guid.NewGuid(), Guid.NewGuid(), Monday.AddHours(8), Monday.AddDays(1).AddHours(9.5), AssetCId);
            // The key carries the run tag, so GetColor finds this run's row. The colour test reads
            // 55295 back.
            Exec("insert into dbo.tblSetupSchedulerColor (ColorType, ColorKey, ColorValue) values (1, @p0, 55295)", "Gold " + Run);
            // Set only after every insert succeeds; if one throws, the next test seeds again.
            seeded = true;
        }

        static string LogSince(long mark)
        {
            // ReadWrite sharing lets the server keep appending while the file is open here.
            using (var f = new FileStream(SqlLog, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                // The mark is a byte length from LogMark, so everything written before it is
                // skipped.
                f.Seek(mark, SeekOrigin.Begin);
                return new StreamReader(f).ReadToEnd();
            }
        }

        static long LogMark() { return new FileInfo(SqlLog).Length; }

        /// <summary>The front end's date block.</summary>
        class DateBlock : IDateBlock
        {
            /// <summary>
            /// Each entry is a [start, end] pair. AddDate returns the new count, while StartDate
            /// and EndDate take a zero-based index.
            /// </summary>
            public readonly List<DateTime[]> Blocks = new List<DateTime[]>();
            public DateTime SchedDate { get; set; }
            public int AddDate(DateTime startDate, DateTime endDate) { Blocks.Add(new[] { startDate, endDate }); return Blocks.Count; }
            public int BlockCount { get { return Blocks.Count; } }
            public DateTime StartDate(int Index) { return Blocks[Index][0]; }
            public DateTime EndDate(int Index) { return Blocks[Index][1]; }
        }

        /// <summary>
        /// Holds one attached driver, its control, and the event strings its handlers recorded, in
        /// the order they were raised.
        /// </summary>
        class Attached
        {
            public CalendarDriver Driver;
            public CalendarControlClass Cal;
            public List<string> Events = new List<string>();
        }

        /// <summary>Creates the driver by its ProgId, attaches a control, shows both assets for a week.</summary>
        static Attached AttachWithWeek(string assets = null)
        {
            Seed();
            // Looks up the type in the driver's assembly whose ProgId is
            // "GarnoLin.CalendarDriver". First throws if no type carries it.
            Type t = typeof(IDataProvider).Assembly.GetTypes().First(x => x.GetCustomAttributes(typeof(ProgIdAttribute), false)
                .Cast<ProgIdAttribute>().Any(p => p.Value == "GarnoLin.CalendarDriver"));
            var a = new Attached { Driver = (CalendarDriver)Activator.CreateInstance(t), Cal = new CalendarControlClass() };
            var d = a.Driver;
            // Each handler appends "EventName detail", so tests can compare the whole sequence of
            // raised events in order.
            d.ThrowError += m => a.Events.Add("ThrowError " + m);
            d.ShowMessage += (k, m) => a.Events.Add("ShowMessage " + m);
            d.LeftClick += () => a.Events.Add("LeftClick");
            d.RightClick += () => a.Events.Add("RightClick");
            // Records the RouteDisplay of a total, which the totals test shows is the name of the
            // schedule's asset.
            d.RightClickTotal += (ve, s, x, y) => a.Events.Add("RightClickTotal " + ve.Event.CustomProperties["RouteDisplay"]);
            d.RightClickEvent += (ve, s, x, y) => a.Events.Add("RightClickEvent " + ((EventData)ve.Event.CustomProperties["Data"]).CListID);
            d.ShowNewMenu += r => a.Events.Add("ShowNewMenu");
            d.ShowJobClick += id => a.Events.Add("ShowJobClick " + id);
            d.EventDblClick += id => a.Events.Add("EventDblClick " + id);
            d.CorrespondenceDblClick += (id, cust) => a.Events.Add("CorrespondenceDblClick " + id);
            // Records only the first block's start as yyyy-MM-dd.
            d.CalenderDate += b => a.Events.Add("CalenderDate " + b.StartDate(0).ToString("yyyy-MM-dd"));
            d.ColorChange += s => a.Events.Add("ColorChange " + s);
            // Settings go through IDataProvider, the interface the front end uses. The connection
            // string and user are set before the control is attached, the assets after, and then
            // ChangeDate.
            IDataProvider p = d;
            p.OdbcConnectionString = Odbc;
            p.LoginUser = "tester";
            p.SetCalendar(a.Cal);
            // By default the assets are the names of A and B joined by a comma. Resources appear
            // in this order.
            p.Assets = assets ?? AssetA + "," + AssetB;
            var block = new DateBlock();
            // From Monday to Monday plus six days is seven days on screen.
            block.AddDate(Monday, Monday.AddDays(6));
            p.ChangeDate(block);
            return a;
        }

        /// <summary>A job of the first asset, added the way GetSchedule adds a row of uspGetScheduler.</summary>
        static EventData AddJob(Attached a, int hour, Enums.Event_Type type = Enums.Event_Type.Job, bool locked = false)
        {
            // CListID is "C" plus the hour, so hour 10 gives "C10", booked 10:00 to 11:00. The
            // click tests identify jobs by this.
            var data = new EventData { EventID = Guid.NewGuid(), CustomerID = Guid.NewGuid(), JobType = type, CListID = "C" + hour, AssetID = AssetAId, Locked = locked,
                SchedStart = Monday.AddHours(hour), SchedEnd = Monday.AddHours(hour + 1) };
            // The first resource is the first asset's schedule, so every added job belongs to
            // asset A.
            CalendarResource r = a.Cal.MultipleResources[0];
            CalendarEvent ev = r.DataProvider.CreateEvent();
            ev.ScheduleID = r.ScheduleIDs[0];
            ev.StartTime = data.SchedStart;
            ev.EndTime = data.SchedEnd;
            // "Day" marks a booking. The per-day all-day events are marked "Total".
            ev.CustomProperties["EventType"] = "Day";
            ev.CustomProperties["Data"] = data;
            // The drag test checks that job.ID is non-zero once this call returns.
            r.DataProvider.AddEvent(ev);
            return data;
        }

        [Fact]
        public void SetCalendar_AttachesAndChoosesSchedules()
        {
            long mark = LogMark();
            var a = AttachWithWeek();
            // Attaching leaves seven custom icons on the Office 2007 theme.
            Assert.Equal(7, ((CalendarThemeOffice2007Class)a.Cal.Theme).CustomIcons.Count);
            Assert.Equal(new[] { AssetA, AssetB }, ((CalendarResourcesClass)a.Cal.MultipleResources).Cast<CalendarResource>().Select(r => r.Name));
            ((IDataProvider)a.Driver).Employees = "7,9";
            // Setting Employees sends uspSchedEmployee with the string quoted exactly as given.
            Assert.Contains("uspSchedEmployee @Techs = '7,9'", LogSince(mark));
            Assert.DoesNotContain(a.Events, e => e.StartsWith("ThrowError"));
        }

        [Fact]
        public void ChangeDate_ShowsTheDaysWithATotalPerScheduleAndDay()
        {
            long mark = LogMark();
            var a = AttachWithWeek();
            Assert.Equal(7, a.Cal.DayView.DaysCount);
            Assert.Contains("CalenderDate 2026-12-14", a.Events);
            // The asset names have become their ids, in the same order, joined by a comma with no
            // spaces.
            Assert.Contains("@AssetsString = '" + AssetAId + "," + AssetBId + "'", LogSince(mark));
            for (int g = 0; g < 2; g++)
            {
                var totals = ((CalendarDataProviderClass)a.Cal.MultipleResources[g].DataProvider).Events;
                // Exactly one all-day total per shown day, because A and B have no booked rows.
                Assert.Equal(7, totals.Count(e => e.AllDayEvent && (string)e.CustomProperties["EventType"] == "Total"));
                // Every event in the provider, totals included, carries the name of its own asset
                // as RouteDisplay.
                Assert.All(totals, e => Assert.Equal(g == 0 ? AssetA : AssetB, e.CustomProperties["RouteDisplay"]));
            }
            // A second block is added day by day, and the first range replaces what was shown.
            var block = new DateBlock();
            block.AddDate(Monday, Monday.AddDays(1));
            block.AddDate(Monday.AddDays(7), Monday.AddDays(8));
            ((IDataProvider)a.Driver).ChangeDate(block);
            // Two blocks of two days each make four days, so the first week's seven days are
            // replaced, not added to.
            Assert.Equal(4, a.Cal.DayView.DaysCount);
            Assert.Equal(4, ((CalendarDataProviderClass)a.Cal.MultipleResources[0].DataProvider).Events.Count);
            // CurrentDate hands back the very block object that was passed in.
            Assert.Same(block, ((IDataProvider)a.Driver).CurrentDate());
        }

        [Fact]
        public void ChangeDate_CountsEveryHourOfABookingLongerThanADay()
        {
            var a = AttachWithWeek(AssetC);
            var events = ((CalendarDataProviderClass)a.Cal.MultipleResources[0].DataProvider).Events;
            Assert.Contains(events, e => (string)e.CustomProperties["EventType"] == "Day" && ((EventData)e.CustomProperties["Data"]).CListID == "C25");
            // Only the total that starts at the first day's midnight is checked.
            var total = events.Single(e => (string)e.CustomProperties["EventType"] == "Total" && e.StartTime == Monday);
            // One job, and the hours counted run from 08:00 to 09:30 the next day: 24 + 1.5 =
            // 25.5.
            Assert.StartsWith("Jobs: 1, 25.5 of ", total.Subject);
        }

        [Fact]
        public void Drag_SavesTheMoveThroughUspUpdateScheduler()
        {
            var a = AttachWithWeek();
            var job = AddJob(a, 10);
            Assert.NotEqual(0, job.ID);
            long mark = LogMark();
            // The expected statement shows the 10:00–11:00 job saved as 13:00–14:00, moved by the
            // same three hours as the pointer went from 10:15 to 13:15.
            Assert.True(a.Cal.Drag(0, Monday.AddHours(10.25), Monday.AddHours(13.25)));
            // The arguments are the event id, 1, the new start and end, 0, the login user, the
            // asset's id and an empty Guid.
            string expected = string.Format("execute uspUpdateScheduler '{0}', 1, '{1}', '{2}', 0, 'tester', '{3}', '{4}'",
                job.EventID, Monday.AddHours(13), Monday.AddHours(14), AssetAId, Guid.Empty);
            Assert.Contains(expected, LogSince(mark));
        }

        [Fact]
        public void Drag_IsRefusedForLockedEventsTotalsAcrossMidnightAndWithoutAllowEdit()
        {
            var a = AttachWithWeek();
            AddJob(a, 8, locked: true);
            AddJob(a, 22);
            AddJob(a, 15);
            long mark = LogMark();
            // The 08:00 job is locked, so the drag is refused.
            Assert.False(a.Cal.Drag(0, Monday.AddHours(8.5), Monday.AddHours(9.5)));
            // Dragging from midnight to midnight grabs the day's all-day total, which cannot be
            // moved.
            Assert.False(a.Cal.Drag(0, Monday, Monday.AddDays(1)));
            // Moved an hour, the 22:00 job would end at the next midnight. The control accepts the
            // drop, but the driver shows "Invalid date span." and saves nothing, as the final log
            // check confirms.
            Assert.True(a.Cal.Drag(0, Monday.AddHours(22.5), Monday.AddHours(23.5)));
            Assert.Contains("ShowMessage Invalid date span.", a.Events);
            ((IDataProvider)a.Driver).AllowEdit = false;
            // An ordinary unlocked job is refused once AllowEdit is off.
            Assert.False(a.Cal.Drag(0, Monday.AddHours(15.5), Monday.AddHours(16.5)));
            Assert.DoesNotContain("uspUpdateScheduler", LogSince(mark));
        }

        [Fact]
        public void Clicks_AreRelayedAsTheFrontEndsEvents()
        {
            var a = AttachWithWeek();
            AddJob(a, 10);
            AddJob(a, 12, Enums.Event_Type.PhoneCall);
            // Clears the events from attaching, such as CalenderDate, so only the clicks are
            // compared.
            a.Events.Clear();
            // In the expected list, a first argument of 2 yields right-button events and 1 yields
            // left ones. The second argument picks the resource: an empty slot opens the new menu,
            // resource 1 at midnight hits B's total, and 10:30 hits job C10.
            a.Cal.Click(2, 0, Monday.AddHours(15));
            a.Cal.Click(2, 1, Monday);
            a.Cal.Click(2, 0, Monday.AddHours(10.5));
            a.Cal.Click(1, 0, Monday.AddHours(10.5));
            a.Cal.DoubleClick(0, Monday.AddHours(10.5));
            // At 12:30 sits the phone call, which raises CorrespondenceDblClick rather than
            // EventDblClick. Its detail is dropped before comparing.
            a.Cal.DoubleClick(0, Monday.AddHours(12.5));
            // A press selects too: a job's selection shows the job (ShowJobClick) before the button's own event.
            Assert.Equal(new[] { "RightClick", "ShowNewMenu", "RightClick", "RightClickTotal " + AssetB, "RightClick", "ShowJobClick C10", "RightClickEvent C10",
                "LeftClick", "ShowJobClick C10", "LeftClick", "ShowJobClick C10", "EventDblClick C10", "LeftClick", "CorrespondenceDblClick" },
                a.Events.Select(e => e.StartsWith("CorrespondenceDblClick") ? "CorrespondenceDblClick" : e));
        }

        [Fact]
        public void SelectedTimeSlot_GivesDayMinutesAndSchedule()
        {
            var a = AttachWithWeek();
            // A left press on asset B's schedule at 09:30, two days after Monday.
            a.Cal.Click(1, 1, Monday.AddDays(2).AddHours(9.5));
            CalendarReturn r = ((IDataProvider)a.Driver).Get_Selected_TimeSlot();
            Assert.Equal(Monday.AddDays(2), r.SchedDate);
            // Times are minutes after midnight: 9.5 × 60 = 570.
            Assert.Equal(570, r.StartTime);
            // 570 + 15 = 585, so the selection is one fifteen-minute slot.
            Assert.Equal(585, r.EndTime);
            Assert.Equal(AssetBId.ToString(), r.AssetId);
            // The schedule is an asset's, not a user's, so no user id is given.
            Assert.Equal(0, r.UserId);
        }

        [Fact]
        public void Colours_ChangeIsRaisedUnderItsComNameAndKeysGiveTheSetUpColour()
        {
            var a = AttachWithWeek();
            IDataProvider p = a.Driver;
            p.ColorScheme = Enums.ColorSchemeEnum.By_Class;
            // Setting the same scheme a second time raises nothing; the one event uses the enum
            // name By_Class.
            p.ColorScheme = Enums.ColorSchemeEnum.By_Class;
            Assert.Single(a.Events, "ColorChange By_Class");
            // By_Class keys colours by the CClass column of the scheduler rows.
            Assert.Equal("CClass", p.ColorKey);
            var block = new DateBlock();
            block.AddDate(Monday, Monday);
            // A single-day block (start equals end). GetColor is checked after this fresh
            // ChangeDate.
            p.ChangeDate(block);
            Assert.Equal(55295, p.GetColor("Gold " + Run));
            // A key with no set-up row gives the fixed default 16777215.
            Assert.Equal(16777215, p.GetColor("no such key"));
        }
    }
}
