Imports System.IO
Imports System.Reflection

''' <summary>003 against the FTP (127.0.0.1:2121, /srv/ftp) and sFTP (127.0.0.1:2222, /srv/sftp) servers of tests/servers.sh.</summary>
Public Class FTPTests
    Private ReadOnly Program As Assembly = GetType(DranoliaFTP.frmMain).Assembly

    ''' <summary>
    ''' Each test starts from a cleaned working folder and emptied server roots, so no file left by
    ''' an earlier test can be fetched or matched. The interval file is then written, which is the
    ''' only setting a test has before its own helpers run.
    ''' </summary>
    Public Sub New()
        CleanFolder()
        For Each root In {"/srv/ftp", "/srv/sftp"}
            ' Directory.GetFiles is not recursive, so only top-level files in each root are
            ' removed and any subfolder stays.
            For Each f In Directory.GetFiles(root)
                File.Delete(f)
            Next
        Next
        WriteFile("PBX_Interval.txt", "10")
    End Sub

    ''' <summary>
    ''' No PBX_sFTP.txt is written here, so the sFTP flag stays at its default, which the defaults
    ''' test shows is false.
    ''' </summary>
    Private Sub FtpSettings()
        WriteFile("PBX_IPAddr.txt", "127.0.0.1:2121")
        WriteFile("PBX_Username.txt", "pbxftp")
        WriteFile("PBX_Password.txt", "pbxpass")
    End Sub

    ''' <summary>
    ''' The routine number picks the sFTP collection method: the tests pass 1 for the write-time
    ''' watermark method and 2 for the directory-listing method.
    ''' </summary>
    Private Sub SftpSettings(routine As Integer)
        WriteFile("PBX_IPAddr.txt", "127.0.0.1:2222")
        WriteFile("PBX_Username.txt", "pbxsftp")
        WriteFile("PBX_Password.txt", "pbxpass")
        WriteFile("PBX_sFTP.txt", "YES")
        WriteFile("PBX_Extension.txt", ".csv")
        WriteFile("PBX_RoutineNum.txt", routine.ToString)
    End Sub

    ''' <summary>
    ''' The age is in hours back from now. For example, age 3 gives a write time three hours ago,
    ''' which places a file before or after the saved watermark. The default 0 leaves the file as
    ''' just written.
    ''' </summary>
    Private Sub ServerFile(root As String, name As String, text As String, Optional age As Double = 0)
        File.WriteAllText(Path.Combine(root, name), text)
        File.SetLastWriteTime(Path.Combine(root, name), Now.AddHours(-age))
    End Sub

    ''' <summary>The tick on which the interval has come round: collection, then hand-over.</summary>
    Private Sub CollectionTick(f As Form)
        ' The counter is set one short, so the tick below reaches the collection. With the default
        ' 10000 ms, 10000 \ 1000 - 1 = 9. Integer division drops any part of a second.
        SetField(f, "gbl_TmrTick", CInt(GetField(f, "gbl_interval")) \ 1000 - 1)
        Tick(f, "tmrMainChat")
    End Sub

    ''' <summary>Connections open on this machine to the sFTP server.</summary>
    Private Function SftpSessions() As Integer
        ' Only Established connections to the sFTP port are counted, so closing sockets in other
        ' states do not hold up tests that poll this count down to zero after a run.
        Return Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpConnections().Count(Function(c) c.RemoteEndPoint.Port = 2222 AndAlso c.State = Net.NetworkInformation.TcpState.Established)
    End Function

    Private Function Cdr(name As String) As String
        ' Reads a file that a collection put in the CDR subfolder. A missing file throws, which
        ' fails the test.
        Return File.ReadAllText(Path.Combine(Folder, "CDR", name))
    End Function

    <Fact>
    Public Sub FirstStartAsksForSettingsAndReadsThemBack()
        ' The handlers answer dialogs in the order they open: the missing-settings message, the
        ' password prompt, then the settings form. titles records each title so the order can be
        ' asserted.
        OnUiThread(Sub()
                       Dim titles = AnswerDialogs(Sub(m) Click(m, "OK"), Password("tis"),
                                                  Sub(s)
                                                      Type(s, "txtIpAddress", "127.0.0.1:2121")
                                                      Type(s, "txtusername", "pbxftp")
                                                      Type(s, "txtpassword", "pbxpass")
                                                      Type(s, "txtExtension", ".csv")
                                                      ' The first checkbox on the settings form is the one
                                                      ' whose value comes back as gbl_sFTP and as YES in
                                                      ' PBX_sFTP.txt.
                                                      DirectCast(FindControls(Of CheckBox)(s).First(), CheckBox).Checked = True
                                                      Click(s, "Save")
                                                  End Sub)
                       Dim f = StartMain(Program)
                       Assert.Equal({"Missing settings", "Password required", "Settings"}, titles.ToArray())
                       Assert.Equal("pbxftp", GetField(f, "gbl_UserName"))
                       Assert.Equal(".csv", GetField(f, "gbl_FileExtension"))
                       Assert.True(CBool(GetField(f, "gbl_sFTP")))
                       Assert.Equal("YES", ReadFile("PBX_sFTP.txt"))
                       ' The interval file written by the constructor is unchanged after the
                       ' settings are saved.
                       Assert.Equal("10", ReadFile("PBX_Interval.txt"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub WrongPasswordEndsTheProgram()
        OnUiThread(Sub()
                       AnswerDialogs(Sub(m) Click(m, "OK"), Password("nope"))
                       Dim f = StartMain(Program)
                       ' Either disposal or hiding of the form counts as the program ending after
                       ' the wrong password.
                       Assert.True(PumpUntil(Function() f.IsDisposed OrElse Not f.Visible))
                       Assert.False(Exists("PBX_Username.txt"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub FtpRoutineFetchesMatchingFilesTurnsTheSeparatorAndDeletesThem()
        FtpSettings()
        ' A name of "*" together with the .csv extension matches a.csv, while b.txt has the wrong
        ' extension and must be left on the server.
        WriteFile("PBX_FileName.txt", "*")
        WriteFile("PBX_Extension.txt", ".csv")
        WriteFile("PBX_FieldSep.txt", ";")
        ServerFile("/srv/ftp", "a.csv", "1;2;3")
        ServerFile("/srv/ftp", "b.txt", "keep")
        ' While an untaken hand-over file exists, a tick does not move the next CDR file, as the
        ' hand-over test shows. This keeps the fetched file in CDR, where Cdr can read it.
        WriteFile("w_db_DatabaseCDR.tis", "previous not taken")
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       CollectionTick(f)
                       ' The separator from PBX_FieldSep.txt is turned into a comma, so "1;2;3"
                       ' becomes "1,2,3".
                       Assert.Equal("1,2,3", Cdr("a.csv"))
                       Assert.False(File.Exists("/srv/ftp/a.csv"))
                       Assert.True(File.Exists("/srv/ftp/b.txt"))
                       ' After a run, CHECKING.txt holds 100 followed by CRLF.
                       Assert.Equal("100" & vbCrLf, ReadFile("CHECKING.txt"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub FtpRoutineWithAnExactNameTakesOnlyThatFile()
        FtpSettings()
        ' The name "cdr" with ".txt" matches the server's CDR.TXT despite the case, while
        ' other.txt, with the same extension but another name, stays.
        WriteFile("PBX_FileName.txt", "cdr")
        WriteFile("PBX_Extension.txt", ".txt")
        ServerFile("/srv/ftp", "CDR.TXT", "x")
        ServerFile("/srv/ftp", "other.txt", "y")
        WriteFile("w_db_DatabaseCDR.tis", "previous not taken")
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       CollectionTick(f)
                       Assert.Equal({"CDR.TXT"}, Directory.GetFiles(Path.Combine(Folder, "CDR")).Select(Function(p) Path.GetFileName(p)).ToArray())
                       Assert.True(File.Exists("/srv/ftp/other.txt"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub SftpRoutineTakesFilesNewerThanTheWatermarkAndKeepsIt()
        SftpSettings(1)
        ' The ages decide the case: old.csv, at three hours, is not taken on the first run,
        ' new.csv, at one hour, is, and new.txt is shut out by the .csv extension.
        ServerFile("/srv/sftp", "old.csv", "old", 3)
        ServerFile("/srv/sftp", "new.csv", "new", 1)
        ServerFile("/srv/sftp", "new.txt", "other", 1)
        WriteFile("w_db_DatabaseCDR.tis", "previous not taken")
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       CollectionTick(f)
                       Assert.Equal({"new.csv"}, Directory.GetFiles(Path.Combine(Folder, "CDR")).Select(Function(p) Path.GetFileName(p)).ToArray())
                       ' The watermark is saved as the taken file's write time, formatted to whole
                       ' seconds.
                       Assert.Equal(File.GetLastWriteTime("/srv/sftp/new.csv").ToString("yyyy-MM-dd HH:mm:ss"), ReadFile("w_sFTP_Lastid.tis"))
                       ' The session must be closed before the second run starts.
                       Assert.True(PumpUntil(Function() SftpSessions() = 0))
                       ' The next run starts from the saved time: nothing new.
                       File.Delete(Path.Combine(Folder, "CDR", "new.csv"))
                       ' The watermark now equals new.csv's write time, so a file at that exact
                       ' time is not taken again.
                       CollectionTick(f)
                       Assert.Empty(Directory.GetFiles(Path.Combine(Folder, "CDR")))
                   End Sub)
    End Sub

    <Fact>
    Public Sub SftpRoutineTakesEveryNewFileWhateverTheListingOrder()
        SftpSettings(1)
        For Each name In {"n1.csv", "n2.csv", "n3.csv"}
            ServerFile("/srv/sftp", name, name)
        Next
        ' The server lists in directory order: the first listed is made the newest.
        Dim listed = Directory.GetFiles("/srv/sftp")
        For i = 0 To listed.Length - 1
            File.SetLastWriteTime(listed(i), Now.AddMinutes(-10 * (i + 1)))
        Next
        WriteFile("w_db_DatabaseCDR.tis", "previous not taken")
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       CollectionTick(f)
                       Assert.Equal(3, Directory.GetFiles(Path.Combine(Folder, "CDR")).Length)
                       ' The expected watermark is that of listed(0), the newest of the three.
                       Assert.Equal(File.GetLastWriteTime(listed(0)).ToString("yyyy-MM-dd HH:mm:ss"), ReadFile("w_sFTP_Lastid.tis"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub DirectoryListingRoutineFetchesOnlyNewNamesAndSavesTheListing()
        SftpSettings(2)
        ServerFile("/srv/sftp", "seen.csv", "s")
        ServerFile("/srv/sftp", "fresh.csv", "f")
        ' The saved listing names seen.csv and gone.csv, so only fresh.csv is new. gone.csv is no
        ' longer on the server, so it must drop out of the listing that is saved.
        WriteFile("PBX_LastDirectoryListing.txt", "seen.csv" & vbCrLf & "gone.csv" & vbCrLf)
        WriteFile("w_db_DatabaseCDR.tis", "previous not taken")
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       CollectionTick(f)
                       Assert.Equal({"fresh.csv"}, Directory.GetFiles(Path.Combine(Folder, "CDR")).Select(Function(p) Path.GetFileName(p)).ToArray())
                       Dim listing = ReadFile("PBX_LastDirectoryListing.txt").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                       ' The order of the saved listing is not fixed, so it is sorted before
                       ' comparing.
                       Assert.Equal({"fresh.csv", "seen.csv"}, listing.OrderBy(Function(x) x).ToArray())
                       Assert.True(PumpUntil(Function() SftpSessions() = 0))
                   End Sub)
    End Sub

    <Fact>
    Public Sub HandOverMovesOneFileAtATimeAndPassesStatuses()
        FtpSettings()
        Directory.CreateDirectory(Path.Combine(Folder, "CDR"))
        WriteFile("CDR/one.csv", "1")
        WriteFile("CDR/two.csv", "2")
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       Assert.Contains("Application Started", ReadFile("w_db_status.wes"))
                       ' The first tick hands over one CDR file into the hand-over file and leaves
                       ' the other in CDR.
                       Tick(f, "tmrMainChat")
                       Dim first = ReadFile("w_db_DatabaseCDR.tis")
                       Assert.Single(Directory.GetFiles(Path.Combine(Folder, "CDR")))
                       ' While the hand-over file exists, a tick neither rewrites it nor takes the
                       ' remaining file.
                       Tick(f, "tmrMainChat")
                       Assert.Equal(first, ReadFile("w_db_DatabaseCDR.tis"))
                       ' Deleting the hand-over file lets the third tick hand over the second
                       ' file, which empties CDR.
                       File.Delete(Path.Combine(Folder, "w_db_DatabaseCDR.tis"))
                       Tick(f, "tmrMainChat")
                       Assert.NotEqual(first, ReadFile("w_db_DatabaseCDR.tis"))
                       Assert.Empty(Directory.GetFiles(Path.Combine(Folder, "CDR")))
                   End Sub)
    End Sub

    <Fact>
    Public Sub InvalidHeartbeatStopsTheNextCollectionAndEndsTheProgram()
        FtpSettings()
        ' A valid reply is placed before start so that the first heartbeat check succeeds.
        WriteFile("man_FTPtofile.tis", HeartbeatReply())
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       Dim hb = DirectCast(GetField(f, "tsDranoliaHB"), ToolStripStatusLabel)
                       Assert.True(PumpUntil(Function() hb.Text.StartsWith("HB Received")))
                       Assert.True(Exists("w_FTP_hb.wes"))
                       ' The reply is swapped for an invalid one, and the authentication tick
                       ' reads it again.
                       WriteFile("man_FTPtofile.tis", HeartbeatReply(valid:=False))
                       Tick(f, "tmrAuthentication")
                       Assert.Equal("Invalid Heartbeat", hb.Text)
                       ' The status file is removed so that the next assertion sees only what the
                       ' following collection writes.
                       File.Delete(Path.Combine(Folder, "w_db_status.wes"))
                       CollectionTick(f)
                       Assert.Contains("Problem Authenticating: Heartbeat not received", ReadFile("w_db_status.wes"))
                       Assert.True(PumpUntil(Function() f.IsDisposed))
                   End Sub)
    End Sub

    <Fact>
    Public Sub SettingsAndSlowStatusMenus()
        FtpSettings()
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       ' There is no missing-settings title, because FtpSettings wrote the
                       ' required files. The password is asked before the settings form opens.
                       Dim titles = AnswerDialogs(Password("TIS"),
                                                  Sub(s)
                                                      Type(s, "txtPath", "/cdr")
                                                      Click(s, "Save")
                                                  End Sub)
                       DirectCast(GetField(f, "SettingsToolStripMenuItem"), ToolStripMenuItem).PerformClick()
                       Assert.Equal({"Password required", "Settings"}, titles.ToArray())
                       Assert.Equal("/cdr", GetField(f, "gbl_Path"))
                       Dim slow = DirectCast(GetField(f, "SlowStatusToolStripMenuItem"), ToolStripMenuItem)
                       slow.PerformClick()
                       Assert.True(slow.Checked)
                   End Sub)
    End Sub

    <Fact>
    Public Sub SettingsDefaultsAndTheCdrFolderCheck()
        OnUiThread(Sub()
                       ' DefaultForm gives a form on which ReadFilesIntoGbl runs alone, against
                       ' only the interval file the constructor wrote. The 10 in that file comes
                       ' back as 10000 ms.
                       Dim f = DefaultForm(Program, "frmMain")
                       Invoke(f, "ReadFilesIntoGbl")
                       Assert.Equal(10000, GetField(f, "gbl_interval"))
                       Assert.Equal("/", GetField(f, "gbl_Path"))
                       Assert.Equal(1, GetField(f, "gbl_RoutineNum"))
                       Assert.False(CBool(GetField(f, "gbl_sFTP")))
                       ' File names are joined under CDR. A name that climbs out of the folder,
                       ' such as "../x.csv", raises an IOException, which the reflective call
                       ' wraps in a TargetInvocationException.
                       Assert.Equal(Path.Combine(Folder, "CDR", "a.csv"), CStr(Invoke(f, "GetCDRFilePath", "a.csv")))
                       Dim ex = Assert.Throws(Of TargetInvocationException)(Function() Invoke(f, "GetCDRFilePath", "../x.csv"))
                       Assert.IsType(Of IOException)(ex.InnerException)
                   End Sub)
    End Sub
End Class
