/*
 * Polls a call-record database for new rows and hands each one on as a comma-joined line appended
 * to w_db_DatabaseCDR.tmp. Routines 1-13 read MySQL and resume by calldate, while routine 14 reads
 * PostgreSQL and resumes by uniqueid; both go through one shared reader loop. Connection settings
 * come from one-value text files, loaded into TheConnection at start and again after the settings
 * dialog closes. Checklist_Working keeps every row taken since start, so later passes skip rows
 * that were already written out. Status text goes to the form and can also be handed on through
 * w_db_status.wes.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using MySql.Data.MySqlClient;
using Npgsql;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Text;
using System.Windows.Forms;

namespace CalteRen
{
    public partial class frmMain
    {
        /// <summary>
        /// One collected row: uniqueid is matched against each later row to skip repeats, and
        /// CompleteRec is the exact line written out.
        /// </summary>
        public class DuplicateChecking
        {
            public string uniqueid;
            public DateTime DatetimeOfCall;
            public string CompleteRec;
            public DateTime DateAdded;
        }

        // The PBX database connection, read from one w_db_*.brarerix file per setting.
        internal class ConnectionDetails
        {
            /// <summary>
            /// These defaults match the ones ReadDBSettings falls back to, so a missing or empty
            /// setting file leaves the same values.
            /// </summary>
            public string IPAddress = "127.1.1.1";
            public int Port = 3306;
            public string dbName = "";
            public string UserName = "";
            public string password = "";
            public string tablename = "";
            public int routinenumber = 0;
            public int queryspeed = 30000;
            public DateTime nextquerydatetime;
            public DateTime lastCollected;
            /// <summary>
            /// Holds a calldate formatted "yyyy-MM-dd HH:mm:ss" for the MySQL routines and a
            /// uniqueid for routine 14.
            /// </summary>
            public string LastCollectedValue = "";
            public string CanProcess = "YES";
            // Starts 150 s back against the 188 s timeout, as 003 does, so the companion has 38 s to answer after start.
            public DateTime Last_GoodHB = DateAndTime.Now.AddSeconds(-150.0);
            public DateTime BRARERIX_Password;
        }

        internal ConnectionDetails TheConnection = new ConnectionDetails();
        /// <summary>
        /// Grows by one entry per new row; its count is shown as Records, and whether it is empty
        /// picks between &gt; and &gt;= in the MySQL query.
        /// </summary>
        private List<DuplicateChecking> Checklist_Working = new List<DuplicateChecking>();
        private bool LCUPresent;
        private DateTime gbl_LastScrubedBuffer;
        private decimal gbl_CheckTbls;

        public frmMain()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Writes only while usedebug.brarerix exists. Both file names are relative, so they
        /// resolve against the current directory, not StartupPath.
        /// </summary>
        private void WriteToDebug(string TextToWrite)
        {
            if (My.MyProject.Computer.FileSystem.FileExists("usedebug.brarerix"))
                My.MyProject.Computer.FileSystem.WriteAllText("DebugDataForDB.brarerix", DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + ": " + TextToWrite + "\r\n", true, Encoding.ASCII);
        }

        private void UpdateScreenText(string TextToShow, bool passOn)
        {
            lblStatus.Text = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + ":" + "\r\n" + TextToShow;
            // The line is passed on only when the previous status has been collected, through a
            // .tmp file so it is never read half-written.
            if (passOn && My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\w_db_status.wes") == false)
            {
                // CRLFs become | so the status stays on one line, and Mid keeps at most the first
                // 251 characters, so a 300-character message loses its last 49.
                string tmpoutstring = Strings.Mid((DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + ": " + TextToShow).Replace("\r\n", "|"), 1, 251);
                My.MyProject.Computer.FileSystem.WriteAllText(Application.StartupPath + "\\w_db_status.tmp", tmpoutstring, false, Encoding.ASCII);
                // RenameFile takes only the new name, so the file stays in StartupPath.
                My.MyProject.Computer.FileSystem.RenameFile(Application.StartupPath + "\\w_db_status.tmp", "w_db_status.wes");
            }
            // Lets the label repaint while polling runs on the UI thread.
            Application.DoEvents();
        }

        private void UpdateScreenStats()
        {
            tsRecords.Text = "Records: " + Checklist_Working.Count.ToString();
            tsLastCollected.Text = "Last: " + TheConnection.LastCollectedValue;
            tsTable.Text = "Table: " + TheConnection.tablename;
        }

        /// <summary>
        /// The whole file, trimmed, is the value; a missing file, an empty file or any read error
        /// gives DefaultValue, and the error is swallowed.
        /// </summary>
        private static string ReadSetting(string FileName, string DefaultValue)
        {
            try
            {
                if (My.MyProject.Computer.FileSystem.FileExists(FileName))
                {
                    string value = My.MyProject.Computer.FileSystem.ReadAllText(FileName, Encoding.ASCII).Trim();
                    if (value != "")
                        return value;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            return DefaultValue;
        }

        private static int ReadNumberSetting(string FileName, int DefaultValue)
        {
            string value = ReadSetting(FileName, "");
            // Non-numeric text such as "abc" gives the default, while "12.7" passes IsNumeric and
            // ToInteger rounds it to 13.
            return Versioned.IsNumeric(value) ? Conversions.ToInteger(value) : DefaultValue;
        }

        // dbchanged tells whether the database the program talks to changed.
        private void ReadDBSettings(ref bool dbchanged)
        {
            // Only these four values count toward dbchanged, so a new user name, password or
            // routine alone reports no change.
            string before = TheConnection.IPAddress + "|" + TheConnection.Port + "|" + TheConnection.dbName + "|" + TheConnection.tablename;
            TheConnection.IPAddress = ReadSetting("w_db_IPAddress.brarerix", "127.1.1.1");
            TheConnection.Port = ReadNumberSetting("w_db_Port.brarerix", 3306);
            TheConnection.dbName = ReadSetting("w_db_dbName.brarerix", "");
            TheConnection.UserName = ReadSetting("w_db_UserName.brarerix", "");
            TheConnection.password = ReadSetting("w_db_Password.brarerix", "");
            TheConnection.tablename = ReadSetting("w_db_TableName.brarerix", "");
            TheConnection.routinenumber = ReadNumberSetting("w_db_Routine.brarerix", 0);
            TheConnection.queryspeed = ReadNumberSetting("w_db_QuerySpeed.brarerix", 30000);
            // The resume point is reloaded from the file each time, replacing any value collected
            // in memory since the last save.
            TheConnection.LastCollectedValue = ReadSetting("w_db_Lastid.brarerix", "");
            dbchanged = before != TheConnection.IPAddress + "|" + TheConnection.Port + "|" + TheConnection.dbName + "|" + TheConnection.tablename;
            WriteToDebug("Settings read, db changed=" + dbchanged.ToString());
        }

        /// <summary>
        /// Reads settings before either timer starts, so the first poll already has a connection
        /// and table to use.
        /// </summary>
        private void frmMain_Load(object sender, EventArgs e)
        {
            Text = "CalteRen " + Application.ProductVersion;
            bool dbchanged = false;
            ReadDBSettings(ref dbchanged);
            // Relative path, checked against the current directory.
            LCUPresent = My.MyProject.Computer.FileSystem.FileExists("DHS_LCU.exe");
            SettingsToolStripMenuItem.Enabled = false;
            SuperToolStripMenuItem.Visible = false;
            UpdateScreenText("Application Started", true);
            // The interval is 10 ms, so the heartbeat timer fires almost at once after load.
            tmrHB.Interval = 10;
            tmrHB.Enabled = true;
            tmrdatacheck.Enabled = true;
        }

        private void SettingsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Polling stops while the modal dialog is open, so no pass runs on half-edited
            // settings.
            tmrdatacheck.Enabled = false;
            My.MyProject.Forms.frmSettings.ShowDialog(this);
            // Disposing makes the next My.Forms access create a fresh settings form.
            My.MyProject.Forms.frmSettings.Dispose();
            bool dbchanged = false;
            ReadDBSettings(ref dbchanged);
            tmrdatacheck.Enabled = true;
        }

        private string MySqlConnectionString()
        {
            return "Server=" + TheConnection.IPAddress + "; Port=" + TheConnection.Port.ToString() + "; Database=" + TheConnection.dbName + "; Uid=" + TheConnection.UserName + "; Pwd=" + TheConnection.password + "; Convert Zero Datetime=True; Connection Timeout=300; Allow Zero Datetime=True;";
        }

        // Routines 1-13 differ only in what the tick allows. The first pass after a start reads rows after the saved
        // calldate (those of that second were taken before the stop); later passes read from the last calldate on, and the
        // uniqueid check skips those already taken, so a row arriving later in that same second is still read.
        private int GoAndCheckForData_MySql()
        {
            MySqlConnection myConnection = new MySqlConnection(MySqlConnectionString());
            // Ordering by calldate leaves LastCollectedValue at the newest calldate read in the
            // pass.
            MySqlCommand myCommand = new MySqlCommand("SELECT * FROM `" + TheConnection.tablename + "` WHERE calldate " + (Checklist_Working.Count == 0 ? ">" : ">=") + " @lastValue ORDER BY calldate", myConnection);
            // An empty resume value becomes a 1900 date, so the first pass reads the whole table.
            myCommand.Parameters.AddWithValue("@lastValue", TheConnection.LastCollectedValue == "" ? "1900-01-01 00:00:00" : TheConnection.LastCollectedValue);
            return GoAndCheckForNewRecords(myConnection, myCommand, false);
        }

        private int GoAndCheckForData_Routine1() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine2() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine3() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine4() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine5() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine6() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine7() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine8() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine9() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine10() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine11() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine12() { return GoAndCheckForData_MySql(); }
        private int GoAndCheckForData_Routine13() { return GoAndCheckForData_MySql(); }

        // Routine 14 reads PostgreSQL and resumes after the last uniqueid saved in LastData.brarerix.
        private int GoAndCheckForData_Routine14()
        {
            // Timeout=300 is the connect timeout in seconds, matching Connection Timeout=300 on
            // the MySQL side.
            NpgsqlConnection pgConnection = new NpgsqlConnection("Host=" + TheConnection.IPAddress + ";Port=" + TheConnection.Port.ToString() + ";Database=" + TheConnection.dbName + ";Username=" + TheConnection.UserName + ";Password=" + TheConnection.password + ";Timeout=300;");
            // Double quotes keep the table name's case in PostgreSQL, and ordering by uniqueid
            // leaves the highest one as the resume point.
            NpgsqlCommand pgCommand = new NpgsqlCommand("SELECT * FROM \"" + TheConnection.tablename + "\" WHERE uniqueid > @lastValue ORDER BY uniqueid", pgConnection);
            pgCommand.Parameters.AddWithValue("@lastValue", R14_TryGetLastIDFromLastDataFile());
            return GoAndCheckForNewRecords(pgConnection, pgCommand, true);
        }

        /// <summary>
        /// Shared loop for both databases: ResumeByUniqueid picks which column's value is saved as
        /// the resume point. Returns the number of new rows, or 0 on any error.
        /// </summary>
        private int GoAndCheckForNewRecords(DbConnection TheDbConnection, DbCommand TheCommand, bool ResumeByUniqueid)
        {
            int numOfData = 0;
            try
            {
                // Opening inside the try means an unreachable server is reported on screen and in
                // the status file, and the pass yields 0.
                TheDbConnection.Open();
                using (DbDataReader reader = TheCommand.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        string uniqueid = reader["uniqueid"].ToString();
                        // Linear scan over every row taken since start, so each read row costs
                        // more as the list grows.
                        if (Checklist_Working.Exists(x => x.uniqueid == uniqueid))
                            continue;
                        // The line keeps the table's column order from SELECT *.
                        string[] fields = new string[reader.FieldCount];
                        for (int i = 0; i < reader.FieldCount; i++)
                            // MySql.Data gives MySqlDateTime when zero dates are allowed, as CheckForNewTables' connection string does.
                            fields[i] = reader[i] is DateTime || reader[i] is MySql.Data.Types.MySqlDateTime ? Convert.ToDateTime(reader[i]).ToString("yyyy-MM-dd HH:mm:ss") : reader[i].ToString();
                        DuplicateChecking newRec = new DuplicateChecking();
                        newRec.uniqueid = uniqueid;
                        // Both routines need a calldate column; if it is missing or not a date,
                        // the catch ends the pass.
                        newRec.DatetimeOfCall = Convert.ToDateTime(reader["calldate"]);
                        newRec.CompleteRec = string.Join(",", fields);
                        newRec.DateAdded = DateAndTime.Now;
                        // Each row is appended as soon as it is read. If a later row throws, rows
                        // already written stay in the file, the list and LastCollectedValue.
                        My.MyProject.Computer.FileSystem.WriteAllText(Application.StartupPath + "\\w_db_DatabaseCDR.tmp", newRec.CompleteRec + "\r\n", true, Encoding.ASCII);
                        Checklist_Working.Add(newRec);
                        // With a 10:15:30 calldate, the next MySQL pass asks for calldate >= that
                        // value, and the uniqueid check drops the rows already taken at that
                        // second.
                        TheConnection.LastCollectedValue = ResumeByUniqueid ? uniqueid : newRec.DatetimeOfCall.ToString("yyyy-MM-dd HH:mm:ss");
                        TheConnection.lastCollected = DateAndTime.Now;
                        numOfData += 1;
                    }
                }
                // Reached only when every row was read without error.
                TheDbConnection.Close();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                UpdateScreenText("Problem getting data from MyPBX" + "\r\n" + "Full Exception -> " + ex.Message, true);
                ProjectData.ClearProjectError();
                // Returning here skips Save_TempData and CheckForFileMoving for this pass.
                return 0;
            }
            // Save_TempData runs only after new rows, while CheckForFileMoving runs after every
            // pass that did not fail, even with zero rows.
            if (numOfData > 0)
                Save_TempData();
            CheckForFileMoving();
            return numOfData;
        }
    }
}
