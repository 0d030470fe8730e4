Imports System.Reflection

Public Class TCPIPTests
    Private ReadOnly Program As Assembly = GetType(DranoliaTCPIP.frmMain).Assembly
    Private Shared NextPort As Integer = 23000

    Public Sub New()
        CleanFolder()
    End Sub

    Private Function StartPbx(ParamArray records() As String) As StubProcess
        NextPort += 1
        WriteFile("records.txt", String.Join(vbLf, records))
        WriteFile("PBX_IPAddr.txt", "localhost")
        WriteFile("PBX_Port.txt", NextPort.ToString)
        WriteFile("PBX_Routine.txt", "1")
        Return New StubProcess("stubs/pbx_cdr_server.py", NextPort.ToString & " records.txt")
    End Function

    Private Function Items(f As Form) As String
        Return String.Join(vbLf, DirectCast(GetField(f, "lstScreen"), ListBox).Items.Cast(Of Object))
    End Function

    <Fact>
    Public Sub FirstStartAsksForSettingsThenReadsThemBackAndConnects()
        Using pbx As New StubProcess("stubs/pbx_cdr_server.py", "23999 /dev/null")
            OnUiThread(Sub()
                           Dim titles = AnswerDialogs(Sub(m) Click(m, "OK"),
                                                      Password("changeme"),
                                                      Sub(s)
                                                          Type(s, "txtIpAddress", "127.0.0.1")
                                                          Type(s, "txtPort", "23999")
                                                          Type(s, "txtRoutine", "1")
                                                          Click(s, "Save")
                                                      End Sub)
                           Dim f = DefaultForm(Program, "frmMain")
                           f.Show()
                           Assert.Equal({"Missing settings", "Password required", "Settings"}, titles.ToArray())
                           Assert.Equal("23999", ReadFile("PBX_Port.txt"))
                           Assert.Equal(23999, GetField(f, "gbl_Port"))
                           Assert.True(PumpUntil(Function() CBool(GetField(f, "gbl_IamConnected"))), "not connected")
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordEndsTheProgram()
        OnUiThread(Sub()
                       AnswerDialogs(Sub(m) Click(m, "OK"), Password("guess"))
                       Dim f = DefaultForm(Program, "frmMain")
                       f.Show()
                       Assert.True(PumpUntil(Function() f.IsDisposed OrElse Not f.Visible))
                       Assert.False(Exists("PBX_Port.txt"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub CollectsRecordsAndHandsThemOnWhenThePreviousIsTaken()
        Using pbx = StartPbx("CDR,1001,2001,00:01", "CDR,1002,2002,00:02", "CDR,1003,2003,00:03")
            OnUiThread(Sub()
                           WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply())
                           WriteFile("w_db_DatabaseCDR.brarerix", "not yet taken")
                           Dim f = DefaultForm(Program, "frmMain")
                           f.Show()
                           Assert.True(PumpUntil(Function() Exists("w_db_DatabaseCDR.tmp") AndAlso ReadFile("w_db_DatabaseCDR.tmp").Contains("1002")), Items(f) & String.Join(",", pbx.Lines))
                           Assert.Equal("not yet taken", ReadFile("w_db_DatabaseCDR.brarerix"))
                           IO.File.Delete(IO.Path.Combine(Folder, "w_db_DatabaseCDR.brarerix"))
                           Assert.True(PumpUntil(Function() Exists("w_db_DatabaseCDR.brarerix")))
                           Assert.Equal("CDR,1001,2001,00:01" & Chr(4) & vbCrLf & "CDR,1002,2002,00:02" & Chr(4) & vbCrLf & "CDR,1003,2003,00:03" & Chr(4) & vbCrLf, ReadFile("w_db_DatabaseCDR.brarerix"))
                           Assert.Contains("CDR,1003,2003,00:03", Items(f))
                           Assert.Equal("CDR Count: 3", DirectCast(GetField(f, "ssTotalCDR"), ToolStripStatusLabel).Text)
                           ' Every chunk was acknowledged.
                           Assert.True(pbx.Count("ACK") >= 3)
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub NakDropsThePartialRecordAndAsksAgain()
        Using pbx = StartPbx("CDR,1001")
            OnUiThread(Sub()
                           WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply())
                           Dim f = DefaultForm(Program, "frmMain")
                           f.Show()
                           Assert.True(PumpUntil(Function() Items(f).Contains("GOT A NAK")))
                           Assert.Equal("", GetField(f, "gbl_CDR"))
                           Assert.True(PumpUntil(Function() pbx.Count("ENQ") >= 3))
                           Assert.Equal("CDR Count: 1", DirectCast(GetField(f, "ssTotalCDR"), ToolStripStatusLabel).Text)
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectIsLogged()
        Dim pbx = StartPbx()
        OnUiThread(Sub()
                       WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply())
                       Dim f = DefaultForm(Program, "frmMain")
                       f.Show()
                       Assert.True(PumpUntil(Function() CBool(GetField(f, "gbl_IamConnected"))), "not connected")
                       pbx.Dispose()
                       Assert.True(PumpUntil(Function() Exists("DisconnectionLog.txt")), "no log")
                       Assert.Contains("You have been disconnected", ReadFile("DisconnectionLog.txt"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub HeartbeatValidThenInvalid()
        Using pbx = StartPbx()
            OnUiThread(Sub()
                           WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply())
                           Dim f = DefaultForm(Program, "frmMain")
                           Dim hb = DirectCast(GetField(f, "tsDranoliaHB"), ToolStripStatusLabel)
                           f.Show()
                           Assert.True(PumpUntil(Function() hb.Text.StartsWith("HB Received")))
                           Assert.True(Exists("w_tcpip_HB.wes"))
                           Assert.Equal("YES", GetField(f, "canprocess"))
                           ' A reply for another folder, then one with the wrong day, are both refused.
                           WriteFile("man_TCPIPtofile.brarerix", "HB,1," & (CInt(Now.DayOfWeek) + 89).ToString & ",/elsewhere\")
                           Tick(f, "tmrAuthentication")
                           Assert.Equal("Invalid Heartbeat", hb.Text)
                           WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply(valid:=False))
                           SetField(f, "canprocess", "YES")
                           Tick(f, "tmrAuthentication")
                           Assert.Equal("Heartbeat not received", GetField(f, "canprocess"))
                           SetField(f, "gbl_IamConnected", True)
                           Tick(f, "tmrCheckSending")
                           Assert.Contains("Cannot Proceess: Heartbeat not received", Items(f))
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsMenuAsksPasswordAndClosingUnsavedAsksFirst()
        Using pbx = StartPbx()
            OnUiThread(Sub()
                           WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply())
                           Dim f = DefaultForm(Program, "frmMain")
                           f.Show()
                           Dim port = ReadFile("PBX_Port.txt")
                           Dim titles = AnswerDialogs(Password("CHANGEME"),
                                                      Sub(s)
                                                          Type(s, "txtPort", "1")
                                                          s.Close()
                                                      End Sub,
                                                      Sub(m) Click(m, "Yes"))
                           DirectCast(GetField(f, "SettingsToolStripMenuItem"), ToolStripMenuItem).PerformClick()
                           Assert.Equal({"Password required", "Settings", "Are you sure?"}, titles.ToArray())
                           Assert.Equal(port, ReadFile("PBX_Port.txt"))
                           DirectCast(GetField(f, "ExitToolStripMenuItem"), ToolStripMenuItem).PerformClick()
                           Assert.True(f.IsDisposed)
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub MissingOrUnparsableSettingsGiveTheDefaults()
        OnUiThread(Sub()
                       WriteFile("PBX_Port.txt", "abc")
                       WriteFile("PBX_Routine.txt", "x")
                       Dim f = DefaultForm(Program, "frmMain")
                       Invoke(f, "GetAllApplicationSettings")
                       Assert.Equal(0, GetField(f, "gbl_Port"))
                       Assert.Equal(-1, GetField(f, "gbl_RoutineNumber"))
                       Assert.Equal("", GetField(f, "gbl_IPAddress"))

                   End Sub)
    End Sub
End Class
