Imports System.IO
Imports System.Reflection

''' <summary>005's main form, heartbeat, timer and dialogs.</summary>
Public Class HTTPTests
    Private ReadOnly Program As Assembly = GetType(DranoliaHTTP.frmMain).Assembly

    Public Sub New()
        CleanFolder()
    End Sub

    Private Sub Settings(type As Integer)
        WriteFile("PBX_Type.txt", type.ToString)
        WriteFile("PBX_IPAddr.txt", "127.0.0.1")
        WriteFile("PBX_Username.txt", "user")
        WriteFile("PBX_Password.txt", "secret")
        WriteFile("man_HTTPtofile.tis", HeartbeatReply())
    End Sub

    Private Function Start() As Form
        Dim f = DefaultForm(Program, "frmMain")
        f.Show()
        Return f
    End Function

    Private Function Menu(f As Form, name As String) As ToolStripMenuItem
        Return DirectCast(GetField(f, name), ToolStripMenuItem)
    End Function

    <Fact>
    Public Sub FirstStartUnlocksSettingsAndTheSettingsAreSavedAndReadBack()
        OnUiThread(Sub()
                       Dim titles = AnswerDialogs(Sub(m) Click(m, "OK"), Password("tis"))
                       Dim f = Start()
                       Assert.Equal({"Missing settings", "Password required"}, titles.ToArray())
                       Assert.True(Menu(f, "SettingsToolStripMenuItem").Enabled)
                       Dim clientBoxShown As Boolean = False
                       AnswerDialogs(Sub(s)
                                         DirectCast(FindControls(Of ComboBox)(s).First(), ComboBox).SelectedIndex = 13
                                         clientBoxShown = FindControls(Of TextBox)(s).First(Function(t) t.Name = "txtSettingsClient").Visible
                                         Type(s, "txtIpAddress", "127.0.0.1")
                                         Type(s, "txtusername", "user")
                                         Type(s, "txtpassword", "secret")
                                         Type(s, "txtSettingsClient", "client-13")
                                         Click(s, "Save")
                                     End Sub)
                       Menu(f, "SettingsToolStripMenuItem").PerformClick()
                       Assert.True(clientBoxShown)
                       Assert.Equal("13", ReadFile("PBX_Type.txt"))
                       Assert.Equal(13, GetField(f, "gbl_PBXType"))
                       Assert.Equal("client-13", GetField(f, "gbl_clientID"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub PasswordMenuUnlocksSettingsOrShowsSuperWhoseBoxesMakeFiles()
        Settings(10)
        OnUiThread(Sub()
                       Dim f = Start()
                       Assert.False(Menu(f, "SettingsToolStripMenuItem").Enabled)
                       AnswerDialogs(Password("TIS"))
                       Menu(f, "PasswordToolStripMenuItem").PerformClick()
                       Assert.True(Menu(f, "SettingsToolStripMenuItem").Enabled)
                       Assert.False(Menu(f, "SuperToolStripMenuItem").Visible)
                       AnswerDialogs(Password("!support"), Sub(s)
                                                              FindControls(Of CheckBox)(s).First(Function(c) c.Name = "chkBoxSuper5").Checked = True
                                                              s.Close()
                                                          End Sub)
                       Menu(f, "PasswordToolStripMenuItem").PerformClick()
                       Assert.True(Menu(f, "SuperToolStripMenuItem").Visible)
                       Menu(f, "SuperToolStripMenuItem").PerformClick()
                       Assert.True(Exists("usedebug.tis"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub HeartbeatValidThenInvalidEndsTheProgramOnTheNextTick()
        Settings(10)
        OnUiThread(Sub()
                       Dim f = Start()
                       Dim hb = DirectCast(GetField(f, "tsDranoliaHB"), ToolStripStatusLabel)
                       Assert.True(PumpUntil(Function() hb.Text.StartsWith("HB Received")))
                       Assert.True(Exists("w_HTTP_hb.wes"))
                       WriteFile("man_HTTPtofile.tis", HeartbeatReply(valid:=False))
                       Tick(f, "tmrAuthentication")
                       Assert.Equal("Invalid Heartbeat", hb.Text)
                       File.Delete(Path.Combine(Folder, "w_db_status.wes"))
                       Tick(f, "tmrMainChat")
                       Assert.Contains("Problem Authenticating: Heartbeat not received", ReadFile("w_db_status.wes"))
                       Assert.True(PumpUntil(Function() f.IsDisposed))
                   End Sub)
    End Sub

    <Fact>
    Public Sub HandOverStatusAndLastDataSurviveARestart()
        Settings(5)
        WriteFile("w_db_DatabaseCDR.tmp", "REC1" & vbCrLf)
        OnUiThread(Sub()
                       Dim f = Start()
                       Assert.Contains("Application Started", ReadFile("w_db_status.wes"))
                       File.Delete(Path.Combine(Folder, "w_db_status.wes"))
                       SetField(f, "canprocess", "YES")
                       Tick(f, "tmrMainChat")
                       Assert.Equal("REC1" & vbCrLf, ReadFile("w_db_DatabaseCDR.tis"))
                       ' A type this program holds no routine for says so.
                       Assert.Contains("PBX type 5 has no routine in this program", ReadFile("w_db_status.wes"))
                       Dim list = DirectCast(GetField(f, "Checklist_Working_R10"), IList)
                       Dim rec = Activator.CreateInstance(Program.GetType("DranoliaHTTP.frmMain+DuplicateChecking"))
                       rec.GetType().GetProperty("DateAdded").SetValue(rec, New Date(2026, 1, 2, 3, 4, 5))
                       rec.GetType().GetProperty("CompleteRec").SetValue(rec, "A,B,C")
                       list.Add(rec)
                       Invoke(f, "Save_TempData", list, "2026-01-02 03:04:05")
                       Assert.Equal("2026-01-02 03:04:05|A,B,C" & vbCrLf, ReadFile("LastData.tis"))
                       Assert.Equal("2026-01-02 03:04:05", ReadFile("w_db_Lastid.tis"))
                       list.Clear()
                       Invoke(f, "ReadFilesIntoGbl")
                       Assert.Equal(1, DirectCast(GetField(f, "Checklist_Working_R10"), IList).Count)
                       Assert.Equal(1, DirectCast(GetField(f, "Checklist_Working_R14"), IList).Count)
                   End Sub)
    End Sub

    <Fact>
    Public Sub RoutinesNeedTheLcuAndTheMenusWork()
        Settings(13)
        OnUiThread(Sub()
                       Dim f = Start()
                       File.Delete(Path.Combine(Folder, "w_db_status.wes"))
                       SetField(f, "canprocess", "YES")
                       Tick(f, "tmrMainChat")
                       Assert.Contains("Cannot run this routine on Dranolia Desktop", ReadFile("w_db_status.wes"))
                       Dim slow = Menu(f, "SlowStatusToolStripMenuItem")
                       slow.PerformClick()
                       Assert.True(slow.Checked)
                       slow.PerformClick()
                       Menu(f, "ExitToolStripMenuItem").PerformClick()
                       Assert.True(f.IsDisposed)
                   End Sub)
    End Sub

    <Fact>
    Public Sub SettingsDefaultsPerType()
        OnUiThread(Sub()
                       Dim f = DefaultForm(Program, "frmMain")
                       WriteFile("PBX_Type.txt", "12")
                       Invoke(f, "ReadFilesIntoGbl")
                       Assert.Equal(1611100800, GetField(f, "gblLastCollectedValue_Routine12"))
                       Assert.Equal(30000, GetField(f, "gbl_interval"))
                       WriteFile("PBX_Type.txt", "x")
                       WriteFile("w_db_Lastid.tis", "2026-01-02 03:04:05")
                       Invoke(f, "ReadFilesIntoGbl")
                       Assert.Equal(-1, GetField(f, "gbl_PBXType"))
                       Assert.Equal(New Date(2026, 1, 2, 3, 4, 5), GetField(f, "gblLastCollectedValue"))
                   End Sub)
    End Sub
End Class
