/*
 * Polls a call-record source on a one-second timer, which hands off to one of fourteen numbered
 * collection routines. A heartbeat exchanged through files in the startup folder decides whether
 * that work may run. tmrHB writes a request file, reads back a reply file and sets
 * TheConnection.CanProcess. tmrdatacheck collects only when CanProcess is "YES" and closes the
 * application when it is anything else. Received records are kept in Checklist_Working, scrubbed
 * every eight hours and saved to LastData.brarerix by Save_TempData, whose last line
 * R14_TryGetLastIDFromLastDataFile reads back. Menu handlers unlock the settings and support items
 * by password and pause timers around modal dialogs.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using MySql.Data.MySqlClient;
using Npgsql;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using static CalteRen.frmMain;

namespace CalteRen
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // The components container is released only on an explicit Dispose and not from a
            // finalizer; the finally block makes sure the base Form teardown still runs if a
            // component throws.
            try
            {
                if (disposing && components is object)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Returns the text before the first "|" on the last non-empty line of LastData.brarerix,
        /// reading from the end of the file so the whole file is never loaded; it returns "" when
        /// the file is missing, empty or cannot be read.
        /// </summary>
        private string R14_TryGetLastIDFromLastDataFile()
        {
            string mylastid = "";
            try
            {
                if (My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\LastData.brarerix")) // This file is used to store the last three entries recieved in either the file or the DB
                {
                    List<string> tmpStringList = new List<string>(); // A list to hold the last three entries
                    using (FileStream fs = new FileStream(Application.StartupPath + "\\LastData.brarerix", FileMode.Open, FileAccess.Read, FileShare.Read))
                    {
                        // Walks backwards one byte at a time and collects at most three non-empty
                        // lines. Example: for "A|x\r\nB|y\r\n" the final LF is skipped because tl
                        // is empty, the CR is dropped, "B|y" is built and stored at the next LF,
                        // then "A|x" is built until pos reaches -1.
                        int newlinesfound = 0;
                        long pos = fs.Length - 1;
                        StringBuilder tl = new StringBuilder();
                        while (pos >= 0 && newlinesfound < 3)
                        {
                            fs.Seek(pos, SeekOrigin.Begin);
                            int u = fs.ReadByte();
                            if (u == 10)
                            {
                                // An LF closes a line only when text has been gathered, so
                                // trailing newlines and blank lines never count toward the three.
                                if (tl.Length > 0)
                                {
                                    // Inserting at index 0 puts the lines back in file order, even
                                    // though they are found last-first.
                                    tmpStringList.Insert(0, tl.ToString());
                                    tl.Clear();
                                    newlinesfound += 1;
                                }
                            }
                            else if (u != 13)
                            {
                                // Each byte becomes one character through Chr, so the text is read
                                // as single-byte characters, matching the ASCII that Save_TempData
                                // writes.
                                tl.Insert(0, Microsoft.VisualBasic.Strings.Chr(u));
                            }
                            pos -= 1L;
                        }
                        // The loop stops at position -1 without an LF before the first line of the
                        // file, so that line is still in tl and is added here.
                        if (newlinesfound < 3 && tl.Length > 0)
                        {
                            tmpStringList.Insert(0, tl.ToString()); // Catches the very first line 
                        }
                    }
                    if (tmpStringList.Count >= 1)
                    {
                        // The last item in the list is the last line of the file; with the
                        // DateAdded sort in Save_TempData, that is the most recently added entry.
                        mylastid = tmpStringList[tmpStringList.Count - 1]; // Get the last entry
                        // Keeps the uniqueid field, which Save_TempData writes first. If the line
                        // has no "|", IndexOf gives -1 and Mid throws, so the catch leaves the
                        // whole line as the result.
                        mylastid = Strings.Mid(mylastid, 1, mylastid.IndexOf("|"));
                    }
                }
                else
                {
                }
            }
            catch (Exception ex1)
            {
                // Any error is swallowed, and the caller gets whatever mylastid held at that
                // point.
                ProjectData.SetProjectError(ex1);
                ProjectData.ClearProjectError();
            }
            return mylastid;
        }

        /// <summary>
        /// Does two separate jobs. It stores TheConnection.LastCollectedValue in
        /// w_db_Lastid.brarerix when its first four characters are numeric. It then rewrites
        /// LastData.brarerix from Checklist_Working sorted by DateAdded.
        /// </summary>
        private void Save_TempData()
        {
            string strToBeSaved, extra;
            try
            {
                // Only the first four characters are tested. Example: "1234abc" gives "1234" and
                // is saved, while "ab12..." gives "ab12" and is only logged.
                extra = Strings.Mid(TheConnection.LastCollectedValue, 1, 4);
                try
                {
                    if (Versioned.IsNumeric(extra))
                    {
                        // The file name has no folder, so it resolves against the current working
                        // directory and not against Application.StartupPath as the other files
                        // here do.
                        My.MyProject.Computer.FileSystem.WriteAllText("w_db_Lastid.brarerix", TheConnection.LastCollectedValue, false, Encoding.ASCII);
                        WriteToDebug("Last Unique id saved as " + TheConnection.LastCollectedValue);
                    }
                    else
                    {
                        WriteToDebug("Last Unique id not saved as the first 4 were non-numeric.LastVal=" + TheConnection.LastCollectedValue);
                    }
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    WriteToDebug("Last Unique id not saved EX=" + ex.Message + "LastVal=" + TheConnection.LastCollectedValue);
                    ProjectData.ClearProjectError();
                }
            }
            catch (Exception ex)
            {
                // Reached when reading the prefix fails, or when the inner catch's own
                // WriteToDebug call throws. A timestamped line is appended to
                // w_db_Lastid_DEBUG.txt, and a failure to write it is ignored.
                ProjectData.SetProjectError(ex);
                try
                {
                    My.MyProject.Computer.FileSystem.WriteAllText(Application.StartupPath + "\\w_db_Lastid_DEBUG.txt", DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + ": Could not write file. LastColValue=" + TheConnection.LastCollectedValue + "   EX_Mess=" + ex.Message + "\r\n", true, Encoding.ASCII);
                }
                catch (Exception ex1)
                {
                    ProjectData.SetProjectError(ex1);
                    ProjectData.ClearProjectError();
                }
                ProjectData.ClearProjectError();
            }



            strToBeSaved = "";
            // Sorting by DateAdded makes the newest-added entry the file's last line, which is the
            // line R14_TryGetLastIDFromLastDataFile picks up.
            Checklist_Working.Sort((x, y) => x.DateAdded.CompareTo(y.DateAdded));
            foreach (var item in Checklist_Working)
            {
                // "|" is removed because it separates the four fields. The change is made on the
                // list item itself, so the in-memory record loses its pipes too.
                item.CompleteRec = item.CompleteRec.Replace("|", "");
                // Each line has the form uniqueid|DatetimeOfCall|CompleteRec|DateAdded followed by
                // CRLF, and both dates use the current culture's default format.
                strToBeSaved = item.uniqueid + "|" + item.DatetimeOfCall.ToString() + "|" + item.CompleteRec + "|" + item.DateAdded.ToString() + "\r\n";
                // Lines are appended to a .tmp file and swapped in afterwards, so LastData.brarerix
                // is never left half written. If the list is empty, no .tmp file is made and the
                // old file is kept.
                My.MyProject.Computer.FileSystem.WriteAllText(Application.StartupPath + "\\LastData.tmp", strToBeSaved, true, Encoding.ASCII);
            }
            // RenameFile refuses to overwrite an existing target, so the old LastData.brarerix is
            // deleted first. Because RenameFile takes only a new name, the file stays in the
            // startup folder.
            if (My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\LastData.tmp"))
            {
                if (My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\LastData.brarerix"))
                    My.MyProject.Computer.FileSystem.DeleteFile(Application.StartupPath + "\\LastData.brarerix");
                My.MyProject.Computer.FileSystem.RenameFile(Application.StartupPath + "\\LastData.tmp", "LastData.brarerix");
            }
        }

        /// <summary>
        /// Both FileExists checks always run because &amp; does not short-circuit. Each call that
        /// finds only the .tmp file promotes it by renaming it in the startup folder and reports
        /// this on screen.
        /// </summary>
        private void CheckForFileMoving()
        {
            // The pending .tmp is only promoted once the reader has consumed and removed the
            // previous .brarerix file, so unread data is never overwritten.
            if (My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\w_db_DatabaseCDR.brarerix") == false & My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\w_db_DatabaseCDR.tmp") == true)
            {
                My.MyProject.Computer.FileSystem.RenameFile(Application.StartupPath + "\\w_db_DatabaseCDR.tmp", "w_db_DatabaseCDR.brarerix");
                UpdateScreenText("Moving tmp File", false);
            }
        }

        /// <summary>
        /// Opens the password dialog, reads PasswordEntered and disposes the dialog, so the next
        /// ShowDialog through My.MyProject.Forms gets a fresh instance. The entry is uppercased
        /// before comparing, so a match does not depend on the case typed.
        /// </summary>
        private void PasswordToolStripMenuItem_Click(System.Object sender, System.EventArgs e)
        {
            My.MyProject.Forms.frmPassword.ShowDialog();
            string entered = My.MyProject.Forms.frmPassword.PasswordEntered;
            My.MyProject.Forms.frmPassword.Dispose();
            if (Operators.CompareString(entered.ToUpper(), "<SETTINGS_PASSWORD>", false) == 0 | Operators.CompareString(entered.ToUpper(), "<SUPPORT_PASSWORD>", false) == 0)
            {
                // The settings password only enables the Settings menu. The support password also
                // shows and enables the Super menu. Both stamp BRARERIX_Password, which tmrHB uses
                // to disable Settings again five minutes later.
                if (Operators.CompareString(entered.ToUpper(), "<SETTINGS_PASSWORD>", false) == 0)
                {
                    SettingsToolStripMenuItem.Enabled = true;
                    TheConnection.BRARERIX_Password = DateAndTime.Now;
                }
                if (Operators.CompareString(entered.ToUpper(), "<SUPPORT_PASSWORD>", false) == 0)
                {
                    SuperToolStripMenuItem.Visible = true;
                    SuperToolStripMenuItem.Enabled = true;
                    SettingsToolStripMenuItem.Enabled = true;
                    TheConnection.BRARERIX_Password = DateAndTime.Now;
                }
            }
            else
            {
                // Invalid Password!
                TheConnection.BRARERIX_Password = DateAndTime.Now.AddMinutes(-10.0);
            }
        }

        /// <summary>
        /// Close raises FormClosing, which ends the whole process, not just this form.
        /// </summary>
        private void ExitToolStripMenuItem_Click(System.Object sender, System.EventArgs e)
        {
            Close();
        }

        private void frmMain_FormClosing(System.Object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            // Both File > Exit and a paused tick pass here; under Mono a tick's DoEvents can take
            // the quit message and Application.Run never returns, so the process is ended here.
            ProjectData.EndApp();
        }

        /// <summary>
        /// The debug form is shown modeless, so both timers keep running while it is open.
        /// </summary>
        private void DebugToolStripMenuItem_Click(System.Object sender, System.EventArgs e)
        {
            My.MyProject.Forms.frmDebug.Show();
        }

        /// <summary>
        /// Finds the most recently created table whose name contains CDR. If its name differs from
        /// TheConnection.tablename, the name is written to w_db_TableName.brarerix and the settings
        /// are reloaded. If w_DontLookForNewTable.brarerix exists in the current directory, the
        /// whole check is skipped.
        /// </summary>
        private void CheckForNewTables()
        {
            if (My.MyProject.Computer.FileSystem.FileExists("w_DontLookForNewTable.brarerix") == true)
            {
                WriteToDebug("Could not find the file");
            }
            else
            {
                string sblQuery = "";

                MySqlConnection myConnection = new MySqlConnection();
                MySqlCommand myCommand = new MySqlCommand();
                MySqlDataAdapter myAdapter = new MySqlDataAdapter();
                DataSet myDataSet = new DataSet();

                sblQuery = "SELECT TABLE_Name,CREATE_time FROM information_schema.TABLES ";
                sblQuery += "WHERE table_Name LIKE '%CDR%' ";
                if (My.MyProject.Computer.FileSystem.FileExists("w_includetablename.brarerix") == true)
                {
                    sblQuery += "and table_schema like @schemaName ";
                    // The schema filter is bound as a parameter with % on both sides. Example: a
                    // dbName of "sales" matches "sales_2" and "old_sales".
                    myCommand.Parameters.AddWithValue("@schemaName", "%" + TheConnection.dbName + "%");
                }
                sblQuery += "ORDER BY CREATE_time DESC ";
                sblQuery += "LIMIT 1 ";

                // Every query text is appended with a timestamp, so w_db_Check.brarerix grows by
                // one line per check.
                My.MyProject.Computer.FileSystem.WriteAllText("w_db_Check.brarerix", "SQL " + DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + ":" + sblQuery + "\r\n", true);

                myConnection.ConnectionString = MySqlConnectionString();
                myCommand.CommandText = sblQuery;
                // Allows the metadata query up to 120 seconds before it times out.
                myCommand.CommandTimeout = 120;
                myCommand.Connection = myConnection;
                myAdapter.SelectCommand = myCommand;

                try
                {
                    UpdateScreenText("Checking Tbls...", false);
                    myConnection.Open();
                    myAdapter.Fill(myDataSet, "GetTablesFromPBX");
                    myConnection.Close();
                    UpdateScreenText("Checking Tbls!!!", false);
                }
                catch (Exception ex)
                {
                    // On a connection or query failure the method returns before any comparison,
                    // so TheConnection.tablename stays as it was.
                    ProjectData.SetProjectError(ex);
                    // We haven't got any data this run
                    UpdateScreenText("Problem getting data from MyPBX - Table Check" + "\r\n" + "Full Exception -> " + ex.Message, true);
                    myConnection.Close();
                    ProjectData.ClearProjectError();
                    return;
                }


                try
                {
                    // ORDER BY CREATE_time DESC with LIMIT 1 returns at most the newest table. The
                    // DataSet is new, so Tables[0] is the "GetTablesFromPBX" table filled above.
                    if (myDataSet.Tables["GetTablesFromPBX"].Rows.Count > 0)
                    {
                        string newTbl = "";
                        newTbl = myDataSet.Tables[0].Rows[0]["TABLE_Name"].ToString();
                        // A table name that differs from the current one is written to
                        // w_db_TableName.brarerix. ReadDBSettings is then run.
                        if (Operators.CompareString(newTbl, TheConnection.tablename, false) != 0)
                        {
                            // The file is overwritten, not appended, so it always holds exactly
                            // one table name.
                            My.MyProject.Computer.FileSystem.WriteAllText("w_db_TableName.brarerix", newTbl, false, Encoding.ASCII);

                            bool dbchanged = false;
                            ReadDBSettings(ref dbchanged);
                        }
                        else
                        {

                        }
                    }
                }
                catch (Exception ex2)
                {
                    // Errors while reading the result are ignored, and the current table name is
                    // kept.
                    ProjectData.SetProjectError(ex2);
                    ProjectData.ClearProjectError();
                }
            }
        }

        /// <summary>
        /// The timer is stopped on entry and restarted with a 1000 ms interval at the end, so a
        /// slow routine cannot overlap the next tick; the Close path returns without restarting it.
        /// Collection happens only once nextquerydatetime has passed. The eight-hour buffer scrub
        /// is checked on every tick, whether or not data was collected.
        /// </summary>
        private void tmrdatacheck_Tick(System.Object sender, System.EventArgs e)
        {
            tmrdatacheck.Enabled = false;
            UpdateScreenText("Checking for Data", true);
            if (DateTime.Compare(TheConnection.nextquerydatetime, DateAndTime.Now) < 0)
            {
                // Settings count as usable only when the IP address differs from the fixed value
                // compared here, the user name and password are not empty and routinenumber is at
                // least 1. Because & does not short-circuit, every comparison runs.
                if (Operators.CompareString(TheConnection.IPAddress, "127.1.1.1", false) != 0 & Operators.CompareString(TheConnection.UserName, "", false) != 0 & Operators.CompareString(TheConnection.password, "", false) != 0 & TheConnection.routinenumber >= 1)
                {
                    if (Operators.CompareString(TheConnection.CanProcess, "YES", false) == 0)
                    {
                        // Version 1.3 - Checking for new tables every 9 hours
                        int numOfData = 0;
                        // Each routine returns its record count into numOfData. Routines 4, 5, 6,
                        // 9 and 10 run only when LCUPresent is true; otherwise a message goes to
                        // the screen and the debug log, and numOfData stays 0.
                        switch (TheConnection.routinenumber)
                        {
                            case 1:
                                {
                                    numOfData = GoAndCheckForData_Routine1();
                                    break;
                                }

                            case 2:
                                {
                                    numOfData = GoAndCheckForData_Routine2();
                                    break;
                                }

                            case 3:
                                {
                                    numOfData = GoAndCheckForData_Routine3();
                                    break;
                                }
                            case 4:
                                {
                                    if (LCUPresent)
                                        numOfData = GoAndCheckForData_Routine4();
                                    else
                                    {
                                        UpdateScreenText("Cannot run this routine on Dranolia Desktop - Contact Dranolia for more information.", true);
                                        WriteToDebug("Main Chat (001) - Cannot run this routine on Dranolia Desktop");
                                    }
                                    break;
                                }

                            case 5:
                                {
                                    if (LCUPresent)
                                        numOfData = GoAndCheckForData_Routine5();
                                    else
                                    {
                                        UpdateScreenText("Cannot run this routine on Dranolia Desktop - Contact Dranolia for more information.", true);
                                        WriteToDebug("Main Chat (001) - Cannot run this routine on Dranolia Desktop");
                                    }
                                    break;
                                }

                            case 6:
                                {
                                    if (LCUPresent)
                                        numOfData = GoAndCheckForData_Routine6();
                                    else
                                    {
                                        UpdateScreenText("Cannot run this routine on Dranolia Desktop - Contact Dranolia for more information.", true);
                                        WriteToDebug("Main Chat (001) - Cannot run this routine on Dranolia Desktop");
                                    }
                                    break;
                                }

                            case 7:
                                {
                                    numOfData = GoAndCheckForData_Routine7();
                                    break;
                                }

                            case 8:
                                {
                                    numOfData = GoAndCheckForData_Routine8();
                                    break;
                                }

                            case 9:
                                {
                                    if (LCUPresent)
                                        numOfData = GoAndCheckForData_Routine9();
                                    else
                                    {
                                        UpdateScreenText("Cannot run this routine on Dranolia Desktop - Contact Dranolia for more information.", true);
                                        WriteToDebug("Main Chat (001) - Cannot run this routine on Dranolia Desktop");
                                    }
                                    break;
                                }

                            case 10:
                                {
                                    if (LCUPresent)
                                        numOfData = GoAndCheckForData_Routine10();
                                    else
                                    {
                                        UpdateScreenText("Cannot run this routine on Dranolia Desktop - Contact Dranolia for more information.", true);
                                        WriteToDebug("Main Chat (001) - Cannot run this routine on Dranolia Desktop");
                                    }
                                    break;
                                }

                            case 11:
                                {
                                    numOfData = GoAndCheckForData_Routine11();
                                    break;
                                }

                            case 12:
                                {
                                    numOfData = GoAndCheckForData_Routine12();
                                    break;
                                }

                            case 13:
                                {
                                    numOfData = GoAndCheckForData_Routine13();
                                    break;
                                }

                            case 14:
                                {
                                    numOfData = GoAndCheckForData_Routine14();
                                    break;
                                }

                            // An unknown routine number only produces a message; nextquerydatetime
                            // is still advanced below, so the message repeats once per query
                            // interval.
                            default:
                                {
                                    UpdateScreenText("Could not find a routine number", true);
                                    break;
                                }
                        }

                        // Only routines 1 to 3 check for new tables. The check runs when
                        // lastCollected is more than nine hours old, or on the first pass while
                        // gbl_CheckTbls is still 0. Example: with lastCollected at 08:00, a tick
                        // at 17:30 passes because 17:00 is earlier than 17:30.
                        if (TheConnection.routinenumber == 1 | TheConnection.routinenumber == 2 | TheConnection.routinenumber == 3)
                        {
                            if (DateTime.Compare(TheConnection.lastCollected.AddHours(9.0), DateAndTime.Now) < 0 | decimal.Compare(gbl_CheckTbls, decimal.Zero) == 0)
                            {
                                gbl_CheckTbls = decimal.One;
                                CheckForNewTables();
                            }
                        }
                    }
                    else
                    {
                        UpdateScreenText("Processing Paused: " + TheConnection.CanProcess, true);
                        // Any CanProcess value other than YES exits the whole application, not
                        // just this tick: closing the main form ends the process in
                        // frmMain_FormClosing (raised inside Application.Exit, Mono's exit there
                        // waits 40 s for its finalizer thread).
                        Close();
                        return;
                    }
                }
                else
                {
                    UpdateScreenText("Problem With DB Settings", true);
                }

                // Advanced even after bad settings or a failed routine, so failures are retried
                // only at the query interval. Example: a queryspeed of 30000 schedules the next
                // query 30 seconds from now.
                TheConnection.nextquerydatetime = DateAndTime.Now.AddMilliseconds(TheConnection.queryspeed);
            }
            // The scrub runs when gbl_LastScrubedBuffer is eight or more hours old; negating "> 0"
            // includes the exact-equal case.
            if (!(DateTime.Compare(gbl_LastScrubedBuffer, DateAndTime.Now.AddHours(-8.0)) > 0))
            {
                // After the sort, the last item is the newest by DateAdded, and its call time is
                // the reference for the cutoff below.
                Checklist_Working.Sort((x, y) => x.DateAdded.CompareTo(y.DateAdded));
                // Cycle through the records and scrub any that are older 8 hours
                // We will cycle through the list in reverse as we might be killing 
                // the pointer otherwise
                for (int v = Checklist_Working.Count - 1; v >= 0; v--)
                {
                    DuplicateChecking tmpEntry = Checklist_Working[v];
                    try
                    {
                        // The cutoff is eight hours before the call time of the current last item,
                        // not before the clock. Example: if the last call is at 20:00, entries
                        // with calls before 12:00 are dropped. Count - 1 is read again on each
                        // pass because the list shrinks.
                        if (DateTime.Compare(tmpEntry.DatetimeOfCall, Checklist_Working[Checklist_Working.Count - 1].DatetimeOfCall.AddHours(-8.0)) < 0)
                        {
                            Checklist_Working.Remove(tmpEntry);
                        }
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        // We don't want to do anything in this exception as it could try to remove items not in the list.
                        ProjectData.ClearProjectError();
                    }
                }
                // The time is stamped here, so the next scrub and save come eight hours after this
                // one.
                gbl_LastScrubedBuffer = DateAndTime.Now;
                // The trimmed buffer is saved right after each scrub, which keeps
                // LastData.brarerix in line with what remains in memory.
                Save_TempData();
            }
            UpdateScreenStats();
            UpdateScreenText("Next Data Retreival at " + TheConnection.nextquerydatetime.ToString("HH:mm:ss"), true);
            // The interval is reset on every pass, so the timer always runs at one second whatever
            // it was set to before.
            tmrdatacheck.Interval = 1000;
            tmrdatacheck.Enabled = true;
        }

        /// <summary>
        /// Runs a file-based heartbeat. A request file is written for another program, its reply is
        /// read back, and TheConnection.CanProcess is set from the reply. The timer is stopped on
        /// entry and re-armed at 5000 ms at the end and in each failure path.
        /// </summary>
        private void tmrHB_Tick(System.Object sender, System.EventArgs e)
        {
            tmrHB.Enabled = false;
            try
            {
                // On three fixed computer names, processing is allowed at once and no files are
                // exchanged.
                if (Operators.CompareString(My.MyProject.Computer.Name, "DEV-PC-A.example", false) == 0 | Operators.CompareString(My.MyProject.Computer.Name, "DEV-PC-B.example", false) == 0 | Operators.CompareString(My.MyProject.Computer.Name, "DEV-PC-C.example", false) == 0)
                {
                    tsDranoliaHB.Text = "Temp HB :" + DateAndTime.Now.ToString("HH:mm:ss");
                    TheConnection.CanProcess = "YES";
                    TheConnection.Last_GoodHB = DateAndTime.Now;
                    return;
                }
                else
                {
                    // The border change, the DoEvents call and the later 500 ms Sleep make the
                    // status label blink. The Sleep blocks the UI thread for half a second on each
                    // tick.
                    tsDranoliaHB.BorderStyle = System.Windows.Forms.Border3DStyle.Bump;
                    System.Windows.Forms.Application.DoEvents();
                    // Version 1.2 - Ask Dranolia to export heartbeat - Check to ensure Dranolia is running
                    if (My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\w_db_hb.wes") == false)
                    {
                        My.MyProject.Computer.FileSystem.WriteAllText(Application.StartupPath + "\\w_db_hb.tmp", DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), false, Encoding.ASCII);
                        My.MyProject.Computer.FileSystem.RenameFile(Application.StartupPath + "\\w_db_hb.tmp", "w_db_hb.wes");
                    }

                    // Settings are disabled again once five minutes have passed since the last
                    // accepted password.
                    if (DateTime.Compare(TheConnection.BRARERIX_Password.AddMinutes(5.0), DateAndTime.Now) < 0 & SettingsToolStripMenuItem.Enabled == true)
                        SettingsToolStripMenuItem.Enabled = false;
                    // A reply is processed only while CanProcess is "YES" or "Heartbeat not
                    // received". Any other value leaves the reply file untouched.
                    if (My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\man_dbtofile.brarerix") == true & (Operators.CompareString(TheConnection.CanProcess, "YES", false) == 0 | Operators.CompareString(TheConnection.CanProcess, "Heartbeat not received", false) == 0))
                    {
                        // Try to rename the heartbeat file somewhere else so we can read it and proceed
                        string myhbvalue;
                        try
                        {
                            // The reply is moved to .tmp before reading, so it cannot be replaced
                            // mid-read. Any .tmp left over from an earlier failed pass is deleted
                            // first, because RenameFile will not overwrite. If the move fails, the
                            // timer retries in 5 seconds.
                            if (My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\man_dbtofile.tmp") == true)
                                My.MyProject.Computer.FileSystem.DeleteFile(Application.StartupPath + "\\man_dbtofile.tmp");
                            My.MyProject.Computer.FileSystem.RenameFile(Application.StartupPath + "\\man_dbtofile.brarerix", "man_dbtofile.tmp");
                        }
                        catch (Exception ex1)
                        {
                            ProjectData.SetProjectError(ex1);
                            tmrHB.Interval = 5000;
                            tmrHB.Enabled = true;
                            ProjectData.ClearProjectError();
                            return;
                        }

                        // Read the file in, and get ride of it
                        try
                        {
                            myhbvalue = My.MyProject.Computer.FileSystem.ReadAllText(Application.StartupPath + "\\man_dbtofile.tmp");
                            My.MyProject.Computer.FileSystem.DeleteFile(Application.StartupPath + "\\man_dbtofile.tmp");
                        }
                        catch (Exception ex2)
                        {
                            ProjectData.SetProjectError(ex2);
                            // An unreadable reply becomes "", so the validation below is skipped
                            // and CanProcess keeps its current value.
                            myhbvalue = "";
                            ProjectData.ClearProjectError();
                        }



                        if (Operators.CompareString(myhbvalue, "", false) != 0)
                        {
                            // The reply must have at least four comma-separated fields. Field
                            // index 3 must equal the startup path plus a backslash, ignoring case
                            // and outer spaces. Fewer fields or a non-numeric index 2 throws into
                            // the outer catch, which leaves CanProcess unchanged.
                            string[] diagnosis = myhbvalue.Split(new char[] { ',' });
                            if (Operators.CompareString(diagnosis[3].TrimStart().TrimEnd().ToUpper(), (Application.StartupPath + "\\").ToUpper(), false) == 0)
                            {
                                // Index 2 minus 88 must equal DayOfWeek plus one, where Sunday
                                // counts as 1. Example: on a Monday DayOfWeek is 1, so index 2
                                // must hold 90.
                                if (((int)DateAndTime.Now.DayOfWeek + 1 == Conversions.ToInteger(diagnosis[2].TrimStart().TrimEnd()) - 88))
                                {
                                    // Allow it to run
                                    tsDranoliaHB.Text = "HB Received:" + DateAndTime.Now.ToString("HH:mm:ss");
                                    TheConnection.CanProcess = "YES";
                                    // Last_GoodHB is stamped only on a valid reply, and it is what
                                    // the 188-second check below measures from.
                                    TheConnection.Last_GoodHB = DateAndTime.Now;
                                }
                                else
                                {
                                    TheConnection.CanProcess = "Heartbeat not received";
                                    tsDranoliaHB.Text = "Invalid Heartbeat";
                                }
                            }
                            else
                            {
                                TheConnection.CanProcess = "Heartbeat not received";
                                tsDranoliaHB.Text = "Invalid Heartbeat";
                            }

                            try
                            {
                                if (My.MyProject.Computer.FileSystem.FileExists(Application.StartupPath + "\\man_dbtofile.tmp") == true)
                                    My.MyProject.Computer.FileSystem.DeleteFile(Application.StartupPath + "\\man_dbtofile.tmp");
                            }
                            catch (Exception ex3)
                            {
                                ProjectData.SetProjectError(ex3);
                                tmrHB.Interval = 5000;
                                tmrHB.Enabled = true;
                                ProjectData.ClearProjectError();
                                return;
                            }
                        }
                    }
                    else
                    {
                        // With no reply this tick, CanProcess drops to "Heartbeat not received"
                        // once 188 seconds have passed since the last good heartbeat. tmrdatacheck
                        // then closes the application on its next due query.
                        if (DateTime.Compare(TheConnection.Last_GoodHB.AddSeconds(188.0), DateAndTime.Now) < 0)
                        {
                            TheConnection.CanProcess = "Heartbeat not received";
                            tsDranoliaHB.Text = "Invalid Heartbeat";
                        }
                    }

                    System.Threading.Thread.Sleep(500);
                    tsDranoliaHB.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter;
                    System.Windows.Forms.Application.DoEvents();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                tmrHB.Interval = 5000;
                tmrHB.Enabled = true;
                ProjectData.ClearProjectError();
            }
            // Both the normal path and the outer catch end here, so the heartbeat keeps a 5-second
            // interval after errors as well.
            tmrHB.Interval = 5000;
            tmrHB.Enabled = true;
        }

        /// <summary>
        /// Both timers are paused while the About dialog is open, so no collection or heartbeat
        /// runs behind it. Both are restarted when it closes.
        /// </summary>
        private void AboutToolStripMenuItem_Click(System.Object sender, System.EventArgs e)
        {
            tmrHB.Enabled = false;
            tmrdatacheck.Enabled = false;
            My.MyProject.Forms.frmAbout.ShowDialog();
            tmrHB.Enabled = true;
            tmrdatacheck.Enabled = true;
        }

        /// <summary>
        /// Only data collection is paused; the heartbeat keeps running during the dialog. The Super
        /// menu is hidden and disabled afterwards, so each use needs the support password again.
        /// </summary>
        private void SuperToolStripMenuItem_Click(System.Object sender, System.EventArgs e)
        {
            tmrdatacheck.Enabled = false;
            My.MyProject.Forms.frmSuper.ShowDialog();
            tmrdatacheck.Enabled = true;
            SuperToolStripMenuItem.Enabled = false;
            SuperToolStripMenuItem.Visible = false;
        }
    }
}
