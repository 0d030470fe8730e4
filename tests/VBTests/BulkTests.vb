Imports System.IO
Imports System.Reflection

''' <summary>001 against the FTPS server of tests/servers.sh (127.0.0.1:8904, root /srv/ftps).</summary>
Public Class BulkTests
    ''' <summary>
    ''' The application's assembly; each test passes it to StartMain to bring up the main form of
    ''' the program under test.
    ''' </summary>
    Private ReadOnly Program As Assembly = GetType(LCUBulkProcessing.frmMain).Assembly
    ''' <summary>
    ''' A 16-character serial that names the server-side files (Serial &amp; ".tis", Serial &amp;
    ''' "_Data_Dump.tis") and serves as the FTP password the form must read back.
    ''' </summary>
    Private Const Serial As String = "LCUSERIAL0000001"
    ''' <summary>
    ''' Local folder behind the FTP server, so tests can plant and inspect server-side files
    ''' directly instead of going through FTP.
    ''' </summary>
    Private Const ServerRoot As String = "/srv/ftps"

    ''' <summary>
    ''' xUnit builds a new instance for every Fact, so each test starts from an emptied working
    ''' folder, an emptied server root and freshly written settings files.
    ''' </summary>
    Public Sub New()
        CleanFolder()
        ' Only top-level files are removed; subfolders of the server root stay in place.
        For Each f In Directory.GetFiles(ServerRoot)
            File.Delete(f)
        Next
        ' The key file carries extra text after the serial ("LCUSERIAL0000001TAIL", 20
        ' characters), and the first test expects gbl_Password to hold only the 16-character
        ' serial.
        WriteFile("albedex_bb_key.tis", Serial & "TAIL")
        ' The trailing CRLF must be dropped: the first test expects gbl_UserName to be exactly
        ' "bulkuser".
        WriteFile("ftpuser.tis", "bulkuser" & vbCrLf)
        WriteFile("w_s_tsoh.tis", "localhost")
    End Sub

    ''' <summary>
    ''' Reads the form's status label; tests match it with EndsWith because the label may carry text
    ''' before the message.
    ''' </summary>
    Private Function Status(f As Form) As String
        Return DirectCast(GetField(f, "lblStatus"), Label).Text
    End Function

    ''' <summary>A process whose name starts with ALBEDEX_LCU, standing for the running LCU.</summary>
    Private Function StartLcu() As Process
        ' Any process whose name begins with ALBEDEX_LCU counts as the LCU, so the sleep binary is
        ' copied under that name; the overwrite flag replaces a copy left by an earlier test.
        File.Copy("/bin/sleep", Path.Combine(Path.GetTempPath(), "ALBEDEX_LCU"), True)
        ' Sleeps 60 seconds, long enough to outlast a test; every test that starts it also kills
        ' it.
        Return Process.Start(Path.Combine(Path.GetTempPath(), "ALBEDEX_LCU"), "60")
    End Function

    <Fact>
    Public Sub StartReadsSettingsAsksForTheDataDumpAndShowsInfo()
        File.WriteAllText(Path.Combine(ServerRoot, Serial & "_Data_Dump.tis"), "127.0.0.1")
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       Assert.Equal("bulkuser", GetField(f, "gbl_UserName"))
                       Assert.Equal(Serial, GetField(f, "gbl_Password"))
                       ' The data dump on the server names the host to use.
                       Assert.Equal("127.0.0.1", GetField(f, "gbl_Host"))
                       ' The menu items are only filled in after one tick of the file timer, not
                       ' at load.
                       Tick(f, "tmrCheckForFile")
                       Assert.Equal("Host: 127.0.0.1", DirectCast(GetField(f, "HostToolStripMenuItem"), ToolStripMenuItem).Text)
                       Assert.Equal("USER: bulkuser", DirectCast(GetField(f, "FTPUserToolStripMenuItem"), ToolStripMenuItem).Text)
                       Assert.Equal("LCU SN: " & Serial, DirectCast(GetField(f, "LCUSNToolStripMenuItem"), ToolStripMenuItem).Text)
                       Assert.Equal("Running Directory: " & Folder, DirectCast(GetField(f, "FolderToolStripMenuItem"), ToolStripMenuItem).Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub TheDataDumpGivesTheHostTrimmedAgainAboutEveryFiveMinutesAndAnEmptyOneKeepsIt()
        ' The trailing CRLF here must be trimmed for gbl_Host to equal the bare host.
        File.WriteAllText(Path.Combine(ServerRoot, Serial & "_Data_Dump.tis"), "127.0.0.1" & vbCrLf)
        ' Sets the timer period to 7 seconds; 43 ticks × 7 s = 301 s, which is roughly five
        ' minutes.
        WriteFile("DelayUpload.txt", "7")
        Using lcu = StartLcu()
            OnUiThread(Sub()
                           Dim f = StartMain(Program)
                           Assert.Equal("127.0.0.1", GetField(f, "gbl_Host"))
                           ' One heartbeat tick while the LCU process is alive, so LCURunning is
                           ' already true when the file timer runs.
                           Tick(f, "tmrHB")
                           ' A tick every 7 s: the 43rd asks again.
                           File.WriteAllText(Path.Combine(ServerRoot, Serial & "_Data_Dump.tis"), " localhost ")
                           ' Starting from 42, the next tick is the 43rd and triggers the re-read;
                           ' the counter is set again before the second check.
                           SetField(f, "Cnt", 42)
                           Tick(f, "tmrCheckForFile")
                           Assert.Equal("localhost", GetField(f, "gbl_Host"))
                           ' An empty data dump must leave the previous host unchanged instead of
                           ' clearing it.
                           File.WriteAllText(Path.Combine(ServerRoot, Serial & "_Data_Dump.tis"), "")
                           SetField(f, "Cnt", 42)
                           Tick(f, "tmrCheckForFile")
                           Assert.Equal("localhost", GetField(f, "gbl_Host"))
                       End Sub)
            lcu.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub HeartbeatFileAndLcuRunningOnlyWhileTheLcuRuns()
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       Tick(f, "tmrHB")
                       Assert.True(Exists("w_bulk_hb.wes"))
                       Assert.False(CBool(GetField(f, "LCURunning")))
                       Using lcu = StartLcu()
                           Tick(f, "tmrHB")
                           Assert.True(CBool(GetField(f, "LCURunning")))
                           ' WaitForExit makes sure the process is gone before the next heartbeat
                           ' tick checks for it.
                           lcu.Kill()
                           lcu.WaitForExit()
                       End Using
                       Tick(f, "tmrHB")
                       Assert.False(CBool(GetField(f, "LCURunning")))
                   End Sub)
    End Sub

    <Fact>
    Public Sub BulkFileIsUploadedRenamedAndThenWaitsOnTheServer()
        Directory.CreateDirectory(Path.Combine(Folder, "albedex_copy_tmp"))
        WriteFile("albedex_copy_tmp/bulk_albedex.tis", "BULK DATA 1")
        Using lcu = StartLcu()
            OnUiThread(Sub()
                           Dim f = StartMain(Program)
                           Tick(f, "tmrHB")
                           Tick(f, "tmrCheckForFile")
                           ' The local bulk_albedex.tis ends up on the server renamed to the
                           ' serial, with its content intact.
                           Assert.Equal("BULK DATA 1", File.ReadAllText(Path.Combine(ServerRoot, Serial & ".tis")))
                           ' After a successful send, no readytosend marker is left on either
                           ' side.
                           Assert.False(File.Exists(Path.Combine(ServerRoot, "readytosend.tra")))
                           Assert.False(Exists("albedex_copy_tmp/readytosend.wes"))
                           Assert.EndsWith("File Renamed", Status(f))
                           ' The server has not taken the last one yet: the next file waits.
                           WriteFile("albedex_copy_tmp/bulk_albedex.tis", "BULK DATA 2")
                           Tick(f, "tmrCheckForFile")
                           Assert.EndsWith("Waiting on Server to process", Status(f))
                           Assert.True(Exists("albedex_copy_tmp/readytosend.wes"))
                       End Sub)
            lcu.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub RefusedLoginSaysTheUploadFailedAndKeepsTheFile()
        ' A wrong serial means a wrong password, so the server refuses the login.
        WriteFile("albedex_bb_key.tis", "WRONGSERIAL00000")
        Directory.CreateDirectory(Path.Combine(Folder, "albedex_copy_tmp"))
        WriteFile("albedex_copy_tmp/bulk_albedex.tis", "BULK DATA")
        Using lcu = StartLcu()
            OnUiThread(Sub()
                           Dim f = StartMain(Program)
                           ' A refused login makes the existence check return False instead of
                           ' raising.
                           Assert.False(CBool(Invoke(f, "CheckIfFtpFileExists", "ftp://localhost:8904/anything.tis")))
                           Tick(f, "tmrHB")
                           Tick(f, "tmrCheckForFile")
                           Assert.EndsWith("File could not be sent now coming back later...", Status(f))
                           ' The refused upload leaves the pending marker in place, so the file is
                           ' kept for a later attempt.
                           Assert.True(Exists("albedex_copy_tmp/readytosend.wes"))
                       End Sub)
            lcu.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionFileIsDeletedOnTheThirtiethTickAndMissingFilesAreReported()
        File.WriteAllText(Path.Combine(ServerRoot, "Dranolia_Connection.tis"), "x")
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       Assert.True(CBool(Invoke(f, "CheckIfFtpFileExists", "ftp://localhost:8904/Dranolia_Connection.tis")))
                       Assert.False(CBool(Invoke(f, "CheckIfFtpFileExists", "ftp://localhost:8904/missing.tis")))
                       ' Starting the counter at 29, the first tick leaves the connection file and
                       ' the second one deletes it.
                       SetField(f, "gbl_intdeletecon", 29)
                       Tick(f, "tmrCheckForFile")
                       Assert.True(File.Exists(Path.Combine(ServerRoot, "Dranolia_Connection.tis")))
                       Tick(f, "tmrCheckForFile")
                       Assert.False(File.Exists(Path.Combine(ServerRoot, "Dranolia_Connection.tis")))
                   End Sub)
    End Sub

    <Fact>
    Public Sub MenusAndANewHostAddress()
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       Dim slow = DirectCast(GetField(f, "SlowStatusToolStripMenuItem"), ToolStripMenuItem)
                       ' Each click toggles the Checked state, so two clicks return it to
                       ' unchecked.
                       slow.PerformClick()
                       Assert.True(slow.Checked)
                       slow.PerformClick()
                       Assert.False(slow.Checked)
                       ' The host is the part before the slash; it replaces gbl_Host, is written
                       ' to w_s_tsoh.tis, and the address file is then removed.
                       WriteFile("albedex_bulk_address.tis", "127.0.0.1/bulk")
                       Tick(f, "tmrCheckForFile")
                       Assert.Equal("127.0.0.1", GetField(f, "gbl_Host"))
                       Assert.Equal("127.0.0.1", ReadFile("w_s_tsoh.tis"))
                       Assert.False(Exists("albedex_bulk_address.tis"))
                   End Sub)
    End Sub
End Class
