Imports System.Reflection

Public Class TCPIPTests
    ''' <summary>
    ''' The program's assembly is loaded into the test process, so the UI tests drive its forms
    ''' through reflection on this thread.
    ''' </summary>
    Private ReadOnly Program As Assembly = GetType(DranoliaTCPIP.frmMain).Assembly
    ''' <summary>
    ''' The base spreads concurrent runs apart. For example, PID 1234 gives 1234 Mod 500 = 234, and
    ''' 23000 + 468 = 23468. Each start increments first, so that run's first port is 23469.
    ''' </summary>
    Private Shared NextPort As Integer = 23000 + (Process.GetCurrentProcess().Id Mod 500) * 2

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts with the shared folder
        ' emptied of earlier settings and data.
        CleanFolder()
    End Sub

    Private Function StartPbx(ParamArray records() As String) As StubProcess
        NextPort += 1
        ' The records are joined with LF. A call with no records writes an empty file.
        WriteFile("records.txt", String.Join(vbLf, records))
        WriteFile("PBX_IPAddr.txt", "localhost")
        WriteFile("PBX_Port.txt", NextPort.ToString)
        WriteFile("PBX_Routine.txt", "1")
        ' The relative records.txt resolves in the shared folder, because CleanFolder made that
        ' folder the current directory and the child inherits it.
        Return New StubProcess("stubs/pbx_cdr_server.py", NextPort.ToString & " records.txt")
    End Function

    Private Function Items(f As Form) As String
        ' The list box items are joined with LF, so Contains can look for one entry among them.
        Return String.Join(vbLf, DirectCast(GetField(f, "lstScreen"), ListBox).Items.Cast(Of Object))
    End Function

    ''' <summary>The program's own exe against the PBX stand-in, with a valid heartbeat reply in its folder.</summary>
    Private Function StartProgram(records As String) As Tuple(Of ProgramProcess, StubProcess)
        NextPort += 1
        Dim prog As New ProgramProcess()
        prog.Write("records.txt", records)
        ' The records path is absolute and quoted, since the temp folder may contain spaces.
        Dim pbx As New StubProcess("stubs/pbx_cdr_server.py", NextPort.ToString & " """ & IO.Path.Combine(prog.WorkDir, "records.txt") & """")
        prog.Write("PBX_IPAddr.txt", "localhost")
        prog.Write("PBX_Port.txt", NextPort.ToString)
        prog.Write("PBX_Routine.txt", "1")
        prog.Write("usedebug.brarerix", "")
        ' A valid reply for the program's own folder is present from the start, so the program is
        ' allowed to process records.
        prog.Write("man_TCPIPtofile.brarerix", prog.HeartbeatReply())
        Return Tuple.Create(prog, pbx)
    End Function

    <Fact>
    Public Sub CollectsRecordsAndHandsThemOnWhenThePreviousIsTaken()
        Dim run = StartProgram("CDR,1001,2001,00:01" & vbLf & "CDR,1002,2002,00:02" & vbLf & "CDR,1003,2003,00:03")
        Using prog = run.Item1, pbx = run.Item2
            ' A file that already exists stands for a hand-off nobody has taken yet. The program
            ' must not overwrite it.
            prog.Write("w_db_DatabaseCDR.brarerix", "not yet taken")
            prog.Start("DranoliaTCPIP.exe")
            ' While the earlier file is still there, records collect in the .tmp file. The test
            ' waits until the second record has reached it.
            Assert.True(ProgramProcess.WaitFor(Function() prog.Read("w_db_DatabaseCDR.tmp").Contains("1002")))
            Assert.Equal("not yet taken", prog.Read("w_db_DatabaseCDR.brarerix"))
            ' Deleting the file is what marks it as taken, and that lets the program hand on what
            ' it has collected.
            IO.File.Delete(IO.Path.Combine(prog.WorkDir, "w_db_DatabaseCDR.brarerix"))
            Assert.True(ProgramProcess.WaitFor(Function() prog.Read("w_db_DatabaseCDR.brarerix") <> ""))
            ' All three records arrive in order, each ending in Chr(4) followed by CRLF.
            Assert.Equal("CDR,1001,2001,00:01" & Chr(4) & vbCrLf & "CDR,1002,2002,00:02" & Chr(4) & vbCrLf & "CDR,1003,2003,00:03" & Chr(4) & vbCrLf, prog.Read("w_db_DatabaseCDR.brarerix"))
            Assert.Contains("5|Updated the Stats", prog.Read("DebugDataForTCPIP.brarerix"))
            ' The test asks for at least three ACKs rather than exactly three, one per record, so
            ' extra ACKs in the log do not fail it.
            Assert.True(pbx.Count("ACK") >= 3)
        End Using
    End Sub

    <Fact>
    Public Sub NakDropsThePartialRecordAndAsksAgain()
        Dim run = StartProgram("CDR,1001")
        Using prog = run.Item1, pbx = run.Item2
            prog.Start("DranoliaTCPIP.exe")
            Assert.True(ProgramProcess.WaitFor(Function() prog.Read("DebugDataForTCPIP.brarerix").Contains("6|Finished the got NAK")))
            ' Three or more ENQs show the program keeps asking after the NAK instead of stopping.
            Assert.True(ProgramProcess.WaitFor(Function() pbx.Count("ENQ") >= 3))
            ' After the NAK exchange the file holds the record exactly once.
            Assert.Equal("CDR,1001" & Chr(4) & vbCrLf, prog.Read("w_db_DatabaseCDR.brarerix"))
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectIsLogged()
        ' Empty records give the server nothing to send; only the connection and its loss matter
        ' here.
        Dim run = StartProgram("")
        Using prog = run.Item1, pbx = run.Item2
            prog.Start("DranoliaTCPIP.exe")
            Assert.True(ProgramProcess.WaitFor(Function() pbx.Count("ENQ") >= 1))
            ' Killing the server mid-run cuts the line. Disposing it again at the end of the Using
            ' block is harmless.
            pbx.Dispose()
            Assert.True(ProgramProcess.WaitFor(Function() prog.Read("DisconnectionLog.txt").Contains("You have been disconnected")))
        End Using
    End Sub

    ''' <summary>The PBX is down at the start, then a PBX played here closes the line (not a reset) in a record.</summary>
    <Fact>
    Public Sub ARefusedOrClosedLineIsConnectedAgainAndItsPartialRecordDropped()
        Dim run = StartProgram("")
        Using prog = run.Item1
            ' The server is killed before the program starts, so its first attempt to connect is
            ' refused.
            run.Item2.Dispose()
            prog.Start("DranoliaTCPIP.exe")
            Assert.True(ProgramProcess.WaitFor(Function() prog.Read("DisconnectionLog.txt").Contains("You have been disconnected")))
            ' The refusal must be logged without ending the program.
            Assert.False(prog.HasExited)
            ' The listener binds the port the program's settings name, and this test plays the PBX
            ' by hand.
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, NextPort)
            listener.Start()
            ' The first connection sends a record with no Chr(4) and then closes. Only the
            ' complete record sent on the second connection may reach the file.
            For Each answer In {"CDR,PART", "CDR,1002" & Chr(4)}
                Dim accepted = listener.AcceptTcpClientAsync()
                Assert.True(accepted.Wait(30000))
                Using pbx = accepted.Result, line = pbx.GetStream()
                    line.ReadTimeout = 30000
                    ' "Welcome" is 7 bytes. The program must answer with byte 5 (ASCII ENQ) before
                    ' any record is sent.
                    line.Write(Text.Encoding.ASCII.GetBytes("Welcome"), 0, 7)
                    Assert.Equal(5, line.ReadByte())
                    line.Write(Text.Encoding.ASCII.GetBytes(answer), 0, answer.Length)
                    ' Byte 6 is ASCII ACK. The program sends it even for the partial record.
                    Assert.Equal(6, line.ReadByte())
                    ' For the complete record the test waits for the file before closing, so the
                    ' final check does not race the write.
                    If answer.EndsWith(Chr(4)) Then Assert.True(ProgramProcess.WaitFor(Function() prog.Read("w_db_DatabaseCDR.brarerix") <> ""))
                End Using
            Next
            listener.Stop()
            Assert.Equal("CDR,1002" & Chr(4) & vbCrLf, prog.Read("w_db_DatabaseCDR.brarerix"))
        End Using
    End Sub

    <Fact>
    Public Sub AnAcceptedSocketHearsWhatThePeerSentBeforeAHandlerWasAttached()
        ' Port 0 lets the system pick a free port, which is read back from LocalEndpoint.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Using peer As New Net.Sockets.TcpClient()
            peer.Connect(Net.IPAddress.Loopback, DirectCast(listener.LocalEndpoint, Net.IPEndPoint).Port)
            peer.GetStream().Write(Text.Encoding.ASCII.GetBytes("Welcome"), 0, 7)
            ' The peer's bytes already sit in the socket's receive buffer before AsyncSocket wraps
            ' the accepted socket.
            Dim accepted As New DranoliaTCPIP.BridaVia.Sockets.AsyncSocket(listener.AcceptSocket(), "1")
            ' The pause lets any receive started by the constructor finish before a handler
            ' exists. The data must still reach the handler attached after it.
            Threading.Thread.Sleep(500)
            Dim heard As String = ""
            AddHandler accepted.socketDataArrival, Sub(id, data) heard &= data
            ' The handler appends from the socket's thread while the test polls; heard is shared
            ' with it through the closure.
            Assert.True(ProgramProcess.WaitFor(Function() heard = "Welcome", 5000))
            accepted.Close()
        End Using
        listener.Stop()
    End Sub

    <Fact>
    Public Sub FirstStartAsksForSettingsThenReadsThemBackAndConnects()
        ' A fixed port and /dev/null as the records file: this test only checks that the program
        ' connects, so no records are needed.
        Using pbx As New StubProcess("stubs/pbx_cdr_server.py", "23999 /dev/null")
            OnUiThread(Sub()
                           ' The handlers answer dialogs in the order they open: a message box,
                           ' the password prompt, then the settings form, where the typed values
                           ' are saved.
                           Dim titles = AnswerDialogs(Sub(m) Click(m, "OK"),
                                                      Password("changeme"),
                                                      Sub(s)
                                                          Type(s, "txtIpAddress", "127.0.0.1")
                                                          Type(s, "txtPort", "23999")
                                                          Type(s, "txtRoutine", "1")
                                                          Click(s, "Save")
                                                      End Sub)
                           Dim f = StartMain(Program)
                           Assert.Equal({"Missing settings", "Password required", "Settings"}, titles.ToArray())
                           Assert.Equal("23999", ReadFile("PBX_Port.txt"))
                           ' The port saved through the dialog must be read back and parsed into
                           ' the integer field, not only written to the file.
                           Assert.Equal(23999, GetField(f, "gbl_Port"))
                           ' PumpUntil keeps this thread's message loop running, which the
                           ' program's socket events need in order to be delivered.
                           Assert.True(PumpUntil(Function() pbx.Count("connected") >= 1))
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordEndsTheProgram()
        OnUiThread(Sub()
                       AnswerDialogs(Sub(m) Click(m, "OK"), Password("guess"))
                       Dim f = StartMain(Program)
                       Assert.True(PumpUntil(Function() f.IsDisposed OrElse Not f.Visible))
                       ' With a wrong password no settings may be saved.
                       Assert.False(Exists("PBX_Port.txt"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub HeartbeatValidThenInvalid()
        Using pbx = StartPbx()
            OnUiThread(Sub()
                           WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply())
                           Dim f = StartMain(Program)
                           Dim hb = DirectCast(GetField(f, "tsDranoliaHB"), ToolStripStatusLabel)
                           ' The status label only changes from the program's own timer, so the
                           ' test pumps messages until it does.
                           Assert.True(PumpUntil(Function() hb.Text.StartsWith("HB Received")))
                           Assert.True(Exists("w_tcpip_HB.wes"))
                           Assert.Equal("YES", GetField(f, "canprocess"))
                           ' A reply for another folder, then one with the wrong day, are both refused.
                           WriteFile("man_TCPIPtofile.brarerix", "HB,1," & (CInt(Now.DayOfWeek) + 89).ToString & ",/elsewhere\")
                           ' Tick calls the handler directly, so the next check does not wait for
                           ' the timer interval.
                           Tick(f, "tmrAuthentication")
                           Assert.Equal("Invalid Heartbeat", hb.Text)
                           WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply())
                           Tick(f, "tmrAuthentication")
                           Assert.Equal("YES", GetField(f, "canprocess"))
                           ' valid:=False adds 1 to the day field, so this reply differs from a
                           ' valid one only in that field.
                           WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply(valid:=False))
                           Tick(f, "tmrAuthentication")
                           Assert.Equal("Heartbeat not received", GetField(f, "canprocess"))
                           ' Forcing the connected flag makes tmrCheckSending reach its heartbeat
                           ' check without a live line. The expected text is matched exactly as
                           ' the program writes it.
                           SetField(f, "gbl_IamConnected", True)
                           Tick(f, "tmrCheckSending")
                           Assert.Contains("Cannot Proceess: Heartbeat not received", Items(f))
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsMenuAsksPasswordAndClosingUnsavedAsksFirstAndThePasswordAskedAgainStartsEmpty()
        Using pbx = StartPbx()
            OnUiThread(Sub()
                           WriteFile("man_TCPIPtofile.brarerix", HeartbeatReply())
                           Dim f = StartMain(Program)
                           ' The port on file is read first, so the test can show that closing the
                           ' settings unsaved leaves it unchanged.
                           Dim port = ReadFile("PBX_Port.txt")
                           ' The password here is uppercase while the first-start test uses
                           ' lowercase, so the program must accept both.
                           Dim titles = AnswerDialogs(Password("CHANGEME"),
                                                      Sub(s)
                                                          Type(s, "txtPort", "1")
                                                          s.Close()
                                                      End Sub,
                                                      Sub(m) Click(m, "Yes"))
                           DirectCast(GetField(f, "SettingsToolStripMenuItem"), ToolStripMenuItem).PerformClick()
                           Assert.Equal({"Password required", "Settings", "Are you sure?"}, titles.ToArray())
                           Assert.Equal(port, ReadFile("PBX_Port.txt"))
                           ' Asked again in the same run, the box starts empty and closing it without OK opens no settings.
                           ' Each showing is disposed after it (.NET runs a kept dialog's Load only once).
                           Dim box As String = Nothing
                           Dim asked As Form = Nothing
                           titles = AnswerDialogs(Sub(p)
                                                      asked = p
                                                      ' The box is read at the moment the dialog is
                                                      ' answered, before anything is typed into it.
                                                      box = FindControls(Of Control)(p).First(Function(x) x.Name = "txtPassword").Text
                                                      p.Close()
                                                  End Sub)
                           DirectCast(GetField(f, "SettingsToolStripMenuItem"), ToolStripMenuItem).PerformClick()
                           Assert.Equal("", box)
                           Assert.Equal({"Password required"}, titles.ToArray())
                           Assert.True(asked.IsDisposed)
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub MissingOrUnparsableSettingsGiveTheDefaults()
        OnUiThread(Sub()
                       WriteFile("PBX_Port.txt", "abc")
                       WriteFile("PBX_Routine.txt", "x")
                       ' DefaultForm does not show the form, so its Load never runs, and the
                       ' private settings reader is called directly.
                       Dim f = DefaultForm(Program, "frmMain")
                       Invoke(f, "GetAllApplicationSettings")
                       ' The unparsable port and routine and the missing IP file must give 0, -1
                       ' and "".
                       Assert.Equal(0, GetField(f, "gbl_Port"))
                       Assert.Equal(-1, GetField(f, "gbl_RoutineNumber"))
                       Assert.Equal("", GetField(f, "gbl_IPAddress"))

                   End Sub)
    End Sub
End Class
