/*
 * Drives the real main form and its dialogs in-process, and once the built program as a separate
 * Mono process, against live MariaDB and PostgreSQL tables. Each test first clears the shared
 * folder of settings, flags, status and output files, writes the settings it needs, then calls the
 * form's timer handlers and routines through reflection. It then reads the files the program
 * leaves behind. Modal dialogs are answered by a timer that runs queued handlers as each dialog
 * appears. Parallel runs are disabled because every test shares the one folder and the same
 * database tables.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using MySql.Data.MySqlClient;
using Npgsql;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CalteRen.Tests
{
    // 004 through frmMain as Program starts it, against MariaDB and PostgreSQL of tests/servers.sh
    // (127.0.0.1, user cdr / cdrpass, database pbx).
    public class CalteRenTests
    {
        /// <summary>
        /// This is the folder of the running executable, taken from the first command-line
        /// argument; the program's settings and output files are looked up there.
        /// </summary>
        static readonly string Folder = Path.GetDirectoryName(Path.GetFullPath(Environment.GetCommandLineArgs()[0]));
        const string MariaDb = "Server=127.0.0.1;Port=3306;Database=pbx;Uid=cdr;Pwd=cdrpass;";
        const string Postgres = "Host=127.0.0.1;Port=5432;Database=pbx;Username=cdr;Password=cdrpass;";

        public CalteRenTests()
        {
            // The program opens its files by relative name, so the current directory must be this
            // folder before any form is created.
            Directory.SetCurrentDirectory(Folder);
            foreach (var pattern in new[] { "*.brarerix", "*.wes", "*.tmp", "DHS_LCU.exe" })
                foreach (var f in Directory.GetFiles(Folder, pattern))
                    File.Delete(f);
        }

        /// <summary>
        /// Read returns an empty string for a missing file, so asserting "" covers both no file and
        /// an empty one.
        /// </summary>
        static void Write(string name, string text) => File.WriteAllText(Path.Combine(Folder, name), text);
        static string Read(string name) => File.Exists(Path.Combine(Folder, name)) ? File.ReadAllText(Path.Combine(Folder, name)) : "";
        /// <summary>
        /// Looks up public or non-public instance fields; a wrong name makes GetField return null,
        /// and GetValue then throws NullReferenceException.
        /// </summary>
        static object Get(object o, string name) => o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);
        /// <summary>
        /// Only non-public instance methods are found, which matches the form's event handlers and
        /// routines called here.
        /// </summary>
        static object Call(object o, string name, params object[] args) => o.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, args);
        static frmMain.ConnectionDetails Conn(frmMain f) => (frmMain.ConnectionDetails)Get(f, "TheConnection");
        static T Ctl<T>(frmMain f, string name) => (T)Get(f, name);

        /// <summary>
        /// Example: on a Wednesday (DayOfWeek 3) the accepted line is "HB,1,92,&lt;folder&gt;\" and
        /// the refused one "HB,1,93,&lt;folder&gt;\". The trailing backslash is appended after the
        /// folder.
        /// </summary>
        static string Heartbeat(bool valid = true, string folder = null) => "HB,1," + ((int)DateTime.Now.DayOfWeek + (valid ? 89 : 90)) + "," + (folder ?? Folder) + "\\";

        /// <summary>
        /// Writes a complete connection setup, with no query speed file. The empty
        /// w_DontLookForNewTable file keeps the table search off unless a test deletes it.
        /// </summary>
        static void Settings(string port, string routine, string table = "cdr")
        {
            Write("w_db_IPAddress.brarerix", "127.0.0.1");
            Write("w_db_Port.brarerix", port);
            Write("w_db_dbName.brarerix", "pbx");
            Write("w_db_UserName.brarerix", "cdr");
            Write("w_db_Password.brarerix", "cdrpass");
            Write("w_db_TableName.brarerix", table);
            Write("w_db_Routine.brarerix", routine);
            Write("w_DontLookForNewTable.brarerix", "");
        }

        // Runs the body on a UI thread of its own with the program's main form shown.
        static void WithForm(Action<frmMain> body)
        {
            // Set on the form thread and read only after Join, so the test thread sees the
            // captured exception.
            Exception failure = null;
            var t = new Thread(() =>
            {
                var f = new frmMain();
                try { f.Show(); Application.DoEvents(); body(f); }
                catch (Exception ex) { failure = ex; }
                // Disposed without closing: closing the main form ends the process (frmMain_FormClosing).
                finally { f.Dispose(); }
            });
            // WinForms needs a single-threaded apartment thread for its forms and modal loops.
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            // Two minutes at most. A body stuck in a dialog that never gets answered fails here
            // instead of hanging the run.
            Assert.True(t.Join(120000));
            // Rethrown on the test thread, so the failure reaches xUnit as a test error. An
            // unhandled exception on the form thread would instead end the process.
            if (failure != null) throw new Exception(failure.Message, failure);
        }

        // Runs the action while a timer answers the modal dialogs it opens, in order, as a person would.
        static void Answering(Action action, params Action<Form>[] handlers)
        {
            // Handlers are used in order, one per dialog; once the queue is empty, later dialogs
            // are left open.
            var queue = new Queue<Action<Form>>(handlers);
            var answered = new HashSet<Form>();
            // A WinForms timer ticks on this thread's message loop, which keeps running inside the
            // modal loop that the action opens.
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                // The answered set stops a dialog that stays open behind a newer one from taking a
                // second handler. An example is the settings form while its close prompt shows.
                var dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(d => d.Modal && d.Visible && !answered.Contains(d));
                if (dialog == null || queue.Count == 0) return;
                answered.Add(dialog);
                var handler = queue.Dequeue();
                // BeginInvoke runs the handler after the tick returns, from inside the dialog's
                // own modal loop, so closing the dialog there lets the action return.
                dialog.BeginInvoke(new Action(() => handler(dialog)));
            };
            timer.Start();
            action();
            timer.Dispose();
        }

        /// <summary>
        /// Opens the password dialog from its menu, types the given password and presses OK.
        /// </summary>
        static void EnterPassword(frmMain f, string password) =>
            Answering(Ctl<ToolStripMenuItem>(f, "PasswordToolStripMenuItem").PerformClick, d => { ((frmPassword)d).txtPassword.Text = password; ((frmPassword)d).btnOK.PerformClick(); });

        // Clicks the button with this text (message boxes included).
        static void Press(Control parent, string text)
        {
            foreach (Control c in parent.Controls)
            {
                // Mnemonic marks are stripped, so a button labelled "&Yes" matches "Yes". The
                // search goes depth-first through nested containers.
                if (c is Button b && b.Text.Replace("&", "") == text) { b.PerformClick(); return; }
                Press(c, text);
            }
        }

        // A data tick whose query time has come.
        static void DataTick(frmMain f)
        {
            // One second in the past, so the tick finds its query due without waiting out the
            // query interval.
            Conn(f).nextquerydatetime = DateTime.Now.AddSeconds(-1);
            Call(f, "tmrdatacheck_Tick", f, EventArgs.Empty);
        }

        static void MariaDbSql(string sql)
        {
            using (var c = new MySqlConnection(MariaDb)) { c.Open(); new MySqlCommand(sql, c).ExecuteNonQuery(); }
        }

        static void PostgresSql(string sql)
        {
            using (var c = new NpgsqlConnection(Postgres)) { c.Open(); new NpgsqlCommand(sql, c).ExecuteNonQuery(); }
        }

        /// <summary>
        /// The {0} slot takes the date column type, datetime for MariaDB and timestamp for
        /// PostgreSQL.
        /// </summary>
        const string CdrColumns = "(calldate {0}, src varchar(20), dst varchar(20), duration int, disposition varchar(20), uniqueid varchar(40))";

        [Fact]
        public void StartReadsSettingsLocksMenusAndRunsTheHeartbeat()
        {
            Settings("3306", "1");
            WithForm(f =>
            {
                // The settings files are read while the form is created, before any password is
                // entered.
                Assert.Equal("127.0.0.1", Conn(f).IPAddress);
                Assert.Equal("cdr", Conn(f).tablename);
                Assert.False(Ctl<ToolStripMenuItem>(f, "SettingsToolStripMenuItem").Enabled);
                Assert.False(Ctl<ToolStripMenuItem>(f, "SuperToolStripMenuItem").Visible);
                // The heartbeat timer runs from the start, and the status file already records the
                // start.
                Assert.True(Ctl<System.Windows.Forms.Timer>(f, "tmrHB").Enabled);
                Assert.Contains("Application Started", Read("w_db_status.wes"));
            });
        }

        [Fact]
        public void UnsetAddressStaysThePlaceholderThatTheTimerRefuses()
        {
            WithForm(f =>
            {
                // With no settings files the address and port keep these starting values.
                Assert.Equal("127.1.1.1", Conn(f).IPAddress);
                Assert.Equal(3306, Conn(f).Port);
                // Even forced to YES, the tick collects nothing for this address: lastCollected
                // stays at MinValue and no temporary file appears.
                Conn(f).CanProcess = "YES";
                DataTick(f);
                Assert.Equal(DateTime.MinValue, Conn(f).lastCollected);
                Assert.Equal("", Read("w_db_DatabaseCDR.tmp"));
            });
        }

        [Fact]
        public void PasswordsUnlockSettingsAndSuperAndTheLockReturnsAfterFiveMinutes()
        {
            WithForm(f =>
            {
                var settings = Ctl<ToolStripMenuItem>(f, "SettingsToolStripMenuItem");
                var super = Ctl<ToolStripMenuItem>(f, "SuperToolStripMenuItem");
                // The settings password enables Settings but leaves Super hidden; the support
                // password is needed for that.
                EnterPassword(f, "<SETTINGS_PASSWORD>");
                Assert.True(settings.Enabled);
                Assert.False(super.Visible);
                EnterPassword(f, "<support_password>");
                Assert.True(super.Visible);
                // Used once, Super is hidden until the support password is given again.
                Answering(super.PerformClick, d => d.Close());
                Assert.False(super.Visible);
                EnterPassword(f, "<support_password>");
                Assert.True(super.Visible && super.Enabled);
                // Shown again, the box starts empty, and closed without OK it counts as a wrong password. Each
                // showing is disposed after it (.NET runs a kept dialog's Load only once).
                frmPassword asked = null;
                string box = null;
                Answering(Ctl<ToolStripMenuItem>(f, "PasswordToolStripMenuItem").PerformClick, d => { asked = (frmPassword)d; box = asked.txtPassword.Text; d.Close(); });
                Assert.Equal("", box);
                Assert.True(asked.IsDisposed);
                // The failed entry leaves BRARERIX_Password more than five minutes old, so the
                // next heartbeat tick disables Settings again.
                Assert.True(Conn(f).BRARERIX_Password < DateTime.Now.AddMinutes(-5));
                Call(f, "tmrHB_Tick", f, EventArgs.Empty);
                Assert.False(settings.Enabled);
            });
        }

        [Fact]
        public void SettingsAreSavedAndAnUnsavedDialogClosedWithYesChangesNothing()
        {
            Settings("3306", "1");
            WithForm(f =>
            {
                EnterPassword(f, "<SETTINGS_PASSWORD>");
                var menu = Ctl<ToolStripMenuItem>(f, "SettingsToolStripMenuItem");
                frmSettings closed = null;
                // The first handler edits the port and closes without saving; the second answers
                // the unsaved-settings prompt with Yes.
                Answering(menu.PerformClick, d => { closed = (frmSettings)d; closed.txtPort.Text = "3307"; closed.Close(); }, d => Press(d, "Yes"));
                // The port file still holds 3306, so closing with Yes wrote nothing.
                Assert.Equal("3306", Read("w_db_Port.brarerix"));
                // Left undisposed, its finalizer crashed the process at exit under Mono.
                Assert.True(closed.IsDisposed);
                Answering(menu.PerformClick, d => { ((frmSettings)d).txtPort.Text = "3307"; ((frmSettings)d).btnSave.PerformClick(); });
                // After Save, the main form's connection carries the new port, so the saved files
                // are read back once the dialog closes.
                Assert.Equal(3307, Conn(f).Port);
            });
        }

        // The program's own exe in a folder of its own with these settings, started with no reply waiting: the
        // companion answers its heartbeat after the start, collection goes on, and a refused reply then ends the process.
        [Fact]
        public void StartWaitsForTheCompanionAndARefusedHeartbeatEndsTheProcess()
        {
            // One known row, so the hand-over file can be compared byte for byte.
            MariaDbSql("DROP TABLE IF EXISTS cdr; CREATE TABLE cdr " + string.Format(CdrColumns, "datetime") + ";" +
                       "INSERT INTO cdr VALUES ('2026-01-01 10:00:00','1001','2001',30,'ANSWERED','1.1');");
            Settings("3306", "1");
            Write("w_db_QuerySpeed.brarerix", "1000");
            // A unique temporary folder keeps this process's files apart from the shared test
            // folder.
            string dir = Path.Combine(Path.GetTempPath(), "calteren_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // CodeBase is a URI, and LocalPath turns it into the folder of the built program,
            // whose files are copied beside the settings.
            foreach (var file in Directory.GetFiles(Path.GetDirectoryName(new Uri(typeof(frmMain).Assembly.CodeBase).LocalPath)).Concat(Directory.GetFiles(Folder, "w_*.brarerix")))
                File.Copy(file, Path.Combine(dir, Path.GetFileName(file)));
            string InDir(string name) => Path.Combine(dir, name);
            // Polls up to 300 times at 100 ms, about thirty seconds, then checks the condition
            // once more for the result.
            bool Until(Func<bool> condition) { for (int i = 0; i < 300 && !condition(); i++) Thread.Sleep(100); return condition(); }
            var info = new ProcessStartInfo("mono", "CalteRen.exe") { WorkingDirectory = dir, UseShellExecute = false };
            // Mono's IOMAP setting lets file names differ in case and use backslashes as
            // separators.
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var program = Process.Start(info))
            {
                try
                {
                    // The heartbeat file shows the program is up and waiting for its companion's
                    // reply.
                    Assert.True(Until(() => File.Exists(InDir("w_db_hb.wes"))));
                    // The companion answers a moment later, after the first data tick.
                    Thread.Sleep(1500);
                    File.WriteAllText(InDir("man_dbtofile.brarerix"), Heartbeat(folder: dir));
                    Assert.True(Until(() => File.Exists(InDir("w_db_DatabaseCDR.brarerix"))));
                    // A row is handed over as one comma-separated line ending in CRLF.
                    Assert.Equal("2026-01-01 10:00:00,1001,2001,30,ANSWERED,1.1\r\n", File.ReadAllText(InDir("w_db_DatabaseCDR.brarerix")));
                    Assert.False(program.HasExited);
                    File.WriteAllText(InDir("man_dbtofile.brarerix"), Heartbeat(valid: false, folder: dir));
                    Assert.True(program.WaitForExit(20000));
                    // A refused reply ends the program normally, with exit code 0.
                    Assert.Equal(0, program.ExitCode);
                }
                finally
                {
                    // Kills the program if an assertion failed while it still ran, so the folder
                    // can be deleted.
                    if (!program.HasExited) program.Kill();
                    program.WaitForExit();
                    Directory.Delete(dir, true);
                }
            }
        }

        [Fact]
        public void Routine1CollectsNewMariaDbRowsOnceAndKeepsTheResumePoint()
        {
            MariaDbSql("DROP TABLE IF EXISTS cdr; CREATE TABLE cdr " + string.Format(CdrColumns, "datetime") + ";" +
                       "INSERT INTO cdr VALUES ('2026-01-01 10:00:00','1001','2001',30,'ANSWERED','1.1'),('2026-01-01 10:05:00','1002','2002',40,'ANSWERED','1.2');");
            Settings("3306", "1");
            Write("man_dbtofile.brarerix", Heartbeat());
            WithForm(f =>
            {
                // One heartbeat tick reads the accepted reply before the first data tick.
                Call(f, "tmrHB_Tick", f, EventArgs.Empty);
                DataTick(f);
                Assert.Equal("2026-01-01 10:00:00,1001,2001,30,ANSWERED,1.1\r\n2026-01-01 10:05:00,1002,2002,40,ANSWERED,1.2\r\n", Read("w_db_DatabaseCDR.brarerix"));
                // The resume point for this routine is the calldate of the newest row, and
                // LastData starts with its uniqueid followed by "|".
                Assert.Equal("2026-01-01 10:05:00", Read("w_db_Lastid.brarerix"));
                Assert.Contains("1.2|", Read("LastData.brarerix"));
                DataTick(f);
                // With no new rows, the second tick leaves no temporary file.
                Assert.Equal("", Read("w_db_DatabaseCDR.tmp"));
                // A row of the last collected second that arrives afterwards is read, once.
                MariaDbSql("INSERT INTO cdr VALUES ('2026-01-01 10:05:00','1003','2003',50,'NO ANSWER','1.3');");
                // Removed so the next hand-over file can be compared on its own.
                File.Delete(Path.Combine(Folder, "w_db_DatabaseCDR.brarerix"));
                DataTick(f);
                // Only the new row of the saved second is written; rows 1.1 and 1.2 are not
                // repeated.
                Assert.Equal("2026-01-01 10:05:00,1003,2003,50,NO ANSWER,1.3\r\n", Read("w_db_DatabaseCDR.brarerix"));
                DataTick(f);
                Assert.Equal("", Read("w_db_DatabaseCDR.tmp"));
            });
            // A restart in the same folder hands over no row again, those of the saved second included.
            File.Delete(Path.Combine(Folder, "w_db_DatabaseCDR.brarerix"));
            Write("man_dbtofile.brarerix", Heartbeat());
            WithForm(f =>
            {
                // A new form in the same folder starts from the saved resume point and LastData.
                Call(f, "tmrHB_Tick", f, EventArgs.Empty);
                DataTick(f);
                Assert.Equal("", Read("w_db_DatabaseCDR.tmp") + Read("w_db_DatabaseCDR.brarerix"));
            });
        }

        [Fact]
        public void Routine14ResumesPostgresRowsByUniqueid()
        {
            PostgresSql("DROP TABLE IF EXISTS cdr; CREATE TABLE cdr " + string.Format(CdrColumns, "timestamp") + ";" +
                        "INSERT INTO cdr VALUES ('2026-01-01 10:00:00','1001','2001',30,'ANSWERED','1.1'),('2026-01-01 10:05:00','1002','2002',40,'ANSWERED','1.2');");
            Settings("5432", "14");
            Write("man_dbtofile.brarerix", Heartbeat());
            WithForm(f =>
            {
                Call(f, "tmrHB_Tick", f, EventArgs.Empty);
                // Routine 14 keys on uniqueid, so the saved resume value is "1.2" rather than a
                // date.
                DataTick(f);
                Assert.Equal("2026-01-01 10:00:00,1001,2001,30,ANSWERED,1.1\r\n2026-01-01 10:05:00,1002,2002,40,ANSWERED,1.2\r\n", Read("w_db_DatabaseCDR.brarerix"));
                Assert.Equal("1.2", Call(f, "R14_TryGetLastIDFromLastDataFile"));
                DataTick(f);
                Assert.Equal("", Read("w_db_DatabaseCDR.tmp"));
                // The new row's calldate is earlier than any collected one, yet it is picked up
                // because its uniqueid is new.
                PostgresSql("INSERT INTO cdr VALUES ('2026-01-01 09:00:00','1003','2003',50,'ANSWERED','1.3');");
                DataTick(f);
                Assert.Equal("2026-01-01 09:00:00,1003,2003,50,ANSWERED,1.3\r\n", Read("w_db_DatabaseCDR.tmp"));
                // The resume file now holds the uniqueid 1.3, not a date.
                Assert.Equal("1.3", Read("w_db_Lastid.brarerix"));
            });
        }

        [Fact]
        public void RoutineNeedingTheLcuRefusesWithoutIt()
        {
            // The constructor deleted DHS_LCU.exe, so routine 4 runs without it; the debug flag
            // makes it log why it refused.
            Settings("3306", "4");
            Write("usedebug.brarerix", "");
            Write("man_dbtofile.brarerix", Heartbeat());
            WithForm(f =>
            {
                Call(f, "tmrHB_Tick", f, EventArgs.Empty);
                DataTick(f);
                Assert.Contains("Cannot run this routine on Dranolia Desktop", Read("DebugDataForDB.brarerix"));
            });
        }

        [Fact]
        public void TableCheckSwitchesToTheNewestCdrTable()
        {
            MariaDbSql("DROP TABLE IF EXISTS cdr_new; DROP TABLE IF EXISTS cdr; CREATE TABLE cdr " + string.Format(CdrColumns, "datetime") + ";");
            // Over a second apart, so cdr_new is the newer table even at one-second resolution.
            Thread.Sleep(1100);
            MariaDbSql("CREATE TABLE cdr_new " + string.Format(CdrColumns, "datetime") + ";");
            Settings("3306", "1");
            // Both flags are changed: the search for a new table is switched on and kept to tables
            // of this database.
            File.Delete(Path.Combine(Folder, "w_DontLookForNewTable.brarerix"));
            Write("w_includetablename.brarerix", "");
            WithForm(f =>
            {
                Call(f, "CheckForNewTables");
                Assert.Equal("cdr_new", Conn(f).tablename);
                // The switch is kept in memory and also written to the table name file.
                Assert.Equal("cdr_new", Read("w_db_TableName.brarerix"));
            });
        }

        [Fact]
        public void WrongDatabasePasswordShowsTheErrorAndLeavesTheResumePoint()
        {
            Settings("3306", "1");
            Write("w_db_Password.brarerix", "wrong");
            Write("w_db_Lastid.brarerix", "2026-01-01 10:05:00");
            Write("man_dbtofile.brarerix", Heartbeat());
            WithForm(f =>
            {
                // Cleared so the file holds only what this routine writes.
                File.Delete(Path.Combine(Folder, "w_db_status.wes"));
                Assert.Equal(0, Call(f, "GoAndCheckForData_Routine1"));
                // The first 21 characters of the status line are skipped before the message is
                // compared.
                Assert.StartsWith("Problem getting data from MyPBX", Read("w_db_status.wes").Substring(21));
                // A failed connection leaves the resume value read from the file unchanged.
                Assert.Equal("2026-01-01 10:05:00", Conn(f).LastCollectedValue);
            });
        }
    }
}
