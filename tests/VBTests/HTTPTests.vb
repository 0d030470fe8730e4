Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions

''' <summary>005's main form, heartbeat, timer and dialogs, and its cloud routines against stubs/cloud_api_server.py.</summary>
Public Class HTTPTests
    ''' <summary>
    ''' Program is the assembly that holds the main form type, and it is used by each StartMain and
    ''' DefaultForm call.
    ''' </summary>
    Private ReadOnly Program As Assembly = GetType(DranoliaHTTP.frmMain).Assembly

    Public Sub New()
        CleanFolder()
    End Sub

    ''' <summary>
    ''' Besides the connection settings, a valid heartbeat reply is written, so that the heartbeat
    ''' is taken soon after start.
    ''' </summary>
    Private Sub Settings(type As Integer)
        WriteFile("PBX_Type.txt", type.ToString)
        WriteFile("PBX_IPAddr.txt", "127.0.0.1")
        WriteFile("PBX_Username.txt", "user")
        WriteFile("PBX_Password.txt", "secret")
        WriteFile("man_HTTPtofile.tis", HeartbeatReply())
    End Sub

    Private Function HeartbeatTaken(f As Form) As Boolean
        ' The status label's text shows whether a heartbeat reply was accepted. Tests poll this
        ' before ticking the main timer.
        Return DirectCast(GetField(f, "tsDranoliaHB"), ToolStripStatusLabel).Text.StartsWith("HB Received")
    End Function

    Private Function Menu(f As Form, name As String) As ToolStripMenuItem
        Return DirectCast(GetField(f, name), ToolStripMenuItem)
    End Function

    <Fact>
    Public Sub FirstStartUnlocksSettingsAndTheSettingsAreSavedAndReadBack()
        OnUiThread(Sub()
                       ' Only two dialogs open at start. The settings form is reached afterwards
                       ' through the menu that the password unlocks.
                       Dim titles = AnswerDialogs(Sub(m) Click(m, "OK"), Password("tis"))
                       Dim f = StartMain(Program)
                       Assert.Equal({"Missing settings", "Password required"}, titles.ToArray())
                       Assert.True(Menu(f, "SettingsToolStripMenuItem").Enabled)
                       Dim clientBoxShown As Boolean = False
                       AnswerDialogs(Sub(s)
                                         ' Choosing index 13 must make the client box visible. The
                                         ' visibility is captured inside the handler because the
                                         ' form is gone once Save is clicked.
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
                       ' The chosen type and client id are saved to files and read back into the
                       ' form's fields.
                       Assert.Equal("13", ReadFile("PBX_Type.txt"))
                       Assert.Equal(13, GetField(f, "gbl_PBXType"))
                       Assert.Equal("client-13", GetField(f, "gbl_clientID"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub PasswordMenuUnlocksSettingsOrShowsSuperWhoseBoxesMakeFiles()
        Settings(10)
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       ' The settings menu stays locked until a password is given.
                       Assert.False(Menu(f, "SettingsToolStripMenuItem").Enabled)
                       AnswerDialogs(Password("TIS"))
                       Menu(f, "PasswordToolStripMenuItem").PerformClick()
                       Assert.True(Menu(f, "SettingsToolStripMenuItem").Enabled)
                       Assert.False(Menu(f, "SuperToolStripMenuItem").Visible)
                       ' A protocol chosen in an earlier run is shown, so choosing another replaces its file.
                       WriteFile("HTTP_TLS.txt", "")
                       ' The second handler answers the form that the Super menu opens. Ticking
                       ' chkBoxSuper5 creates usedebug.tis and radSuper3 leaves HTTP_TLS12.txt as
                       ' the only protocol file. Closing the form is enough to make the files; no
                       ' Save is clicked.
                       AnswerDialogs(Password("!support"), Sub(s)
                                                              FindControls(Of CheckBox)(s).First(Function(c) c.Name = "chkBoxSuper5").Checked = True
                                                              FindControls(Of RadioButton)(s).First(Function(c) c.Name = "radSuper3").Checked = True
                                                              s.Close()
                                                          End Sub)
                       Menu(f, "PasswordToolStripMenuItem").PerformClick()
                       Assert.True(Menu(f, "SuperToolStripMenuItem").Visible)
                       Menu(f, "SuperToolStripMenuItem").PerformClick()
                       Assert.True(Exists("usedebug.tis"))
                       Assert.Equal({"HTTP_TLS12.txt"}, Directory.GetFiles(Folder, "HTTP_*.txt").Select(Function(p) Path.GetFileName(p)).ToArray())
                   End Sub)
    End Sub

    ''' <summary>
    ''' The program's own exe with no reply from the companion: the heartbeat is refused and the
    ''' process ends (under Mono the main tick runs inside the heartbeat tick's DoEvents here).
    ''' </summary>
    <Fact>
    Public Sub WithoutTheCompanionsReplyTheProcessEnds()
        ' The built exe runs as a separate process with its own folder, and no companion reply
        ' file is written to it.
        Using prog As New ProgramProcess()
            prog.Write("PBX_Type.txt", "5")
            prog.Write("PBX_IPAddr.txt", "127.0.0.1")
            prog.Write("PBX_Username.txt", "user")
            prog.Write("PBX_Password.txt", "secret")
            prog.Start("DranoliaHTTP.exe")
            Assert.True(ProgramProcess.WaitFor(Function() prog.HasExited))
            ' Exit code 0 shows the program closed itself. A non-empty heartbeat file shows that a
            ' request was written before it ended.
            Assert.Equal(0, prog.ExitCode)
            Assert.NotEqual("", prog.Read("w_HTTP_hb.wes"))
        End Using
    End Sub

    <Fact>
    Public Sub HandOverStatusAndLastDataSurviveARestart()
        Settings(5)
        ' A .tmp file left by an earlier run must be handed over after the restart.
        WriteFile("w_db_DatabaseCDR.tmp", "REC1" & vbCrLf)
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       Assert.Contains("Application Started", ReadFile("w_db_status.wes"))
                       Assert.True(PumpUntil(Function() HeartbeatTaken(f)))
                       File.Delete(Path.Combine(Folder, "w_db_status.wes"))
                       Tick(f, "tmrMainChat")
                       ' The first main tick turns the leftover .tmp into the hand-over file
                       ' unchanged.
                       Assert.Equal("REC1" & vbCrLf, ReadFile("w_db_DatabaseCDR.tis"))
                       ' A type this program holds no routine for says so.
                       Assert.Contains("PBX type 5 has no routine in this program", ReadFile("w_db_status.wes"))
                       ' Save_TempData writes the records in the working list together with the
                       ' time passed in.
                       Dim list = DirectCast(GetField(f, "Checklist_Working_R10"), IList)
                       Dim rec = Activator.CreateInstance(Program.GetType("DranoliaHTTP.frmMain+DuplicateChecking"))
                       rec.GetType().GetProperty("DateAdded").SetValue(rec, New Date(2026, 1, 2, 3, 4, 5))
                       rec.GetType().GetProperty("CompleteRec").SetValue(rec, "A,B,C")
                       list.Add(rec)
                       Invoke(f, "Save_TempData", list, "2026-01-02 03:04:05")
                       ' Each LastData.tis line is the time, a bar, then the complete record.
                       ' w_db_Lastid.tis holds the time alone.
                       Assert.Equal("2026-01-02 03:04:05|A,B,C" & vbCrLf, ReadFile("LastData.tis"))
                       Assert.Equal("2026-01-02 03:04:05", ReadFile("w_db_Lastid.tis"))
                       ' After the list is cleared, ReadFilesIntoGbl rebuilds it from
                       ' LastData.tis. The R11 list gets the same single record from that file.
                       list.Clear()
                       Invoke(f, "ReadFilesIntoGbl")
                       Assert.Equal(1, DirectCast(GetField(f, "Checklist_Working_R10"), IList).Count)
                       Assert.Equal(1, DirectCast(GetField(f, "Checklist_Working_R11"), IList).Count)
                   End Sub)
    End Sub

    <Fact>
    Public Sub RoutinesNeedTheLcuAndTheMenusWork()
        Settings(13)
        OnUiThread(Sub()
                       Dim f = StartMain(Program)
                       Assert.True(PumpUntil(Function() HeartbeatTaken(f)))
                       File.Delete(Path.Combine(Folder, "w_db_status.wes"))
                       ' Settings(13) writes no LCU file, so the routine refuses to run and writes
                       ' a status message instead.
                       Tick(f, "tmrMainChat")
                       Assert.Contains("Cannot run this routine on Dranolia Desktop", ReadFile("w_db_status.wes"))
                       Dim slow = Menu(f, "SlowStatusToolStripMenuItem")
                       slow.PerformClick()
                       Assert.True(slow.Checked)
                       slow.PerformClick()
                   End Sub)
    End Sub

    <Fact>
    Public Sub SettingsDefaultsPerType()
        OnUiThread(Sub()
                       Dim f = DefaultForm(Program, "frmMain")
                       WriteFile("PBX_Type.txt", "12")
                       Invoke(f, "ReadFilesIntoGbl")
                       ' Type 12 brings its own fixed starting value and a 30000 ms interval.
                       Assert.Equal(1611100800, GetField(f, "gblLastCollectedValue_Routine12"))
                       Assert.Equal(30000, GetField(f, "gbl_interval"))
                       ' A type that is not a number reads as -1. The saved last id is parsed back
                       ' into a Date.
                       WriteFile("PBX_Type.txt", "x")
                       WriteFile("w_db_Lastid.tis", "2026-01-02 03:04:05")
                       Invoke(f, "ReadFilesIntoGbl")
                       Assert.Equal(-1, GetField(f, "gbl_PBXType"))
                       Assert.Equal(New Date(2026, 1, 2, 3, 4, 5), GetField(f, "gblLastCollectedValue"))
                   End Sub)
    End Sub

    ''' <summary>A data file for the stand-in: ' stands for a double quote, {h-N} for N hours ago, {d-N} for noon N days ago.</summary>
    Private Function Data(json As String) As String
        ' Each call gets a uniquely named temp file, so the users and calls data never overwrite
        ' each other.
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".json")
        ' For example, {h-2} becomes now minus two hours, and {d-1} becomes noon yesterday, both
        ' written as local time without an offset.
        IO.File.WriteAllText(file, Regex.Replace(json.Replace("'", """"), "\{([hd])-(\d+)\}",
                                                 Function(m) If(m.Groups(1).Value = "h", Now.AddHours(-CInt(m.Groups(2).Value)), Today.AddDays(-CInt(m.Groups(2).Value)).AddHours(12)).ToString("yyyy-MM-ddTHH:mm:ss")))
        Return file
    End Function

    ''' <summary>
    ''' A cloud routine's settings (client id "client", or "user" for routine 10, and a secret holding characters a
    ''' form body must encode), the LCU beside the program, one run an hour, and the stand-in serving these users and calls.
    ''' </summary>
    Private Function Cloud(type As Integer, users As String, calls As String) As StubProcess
        Settings(type)
        WriteFile("PBX_Password.txt", "se+c&r=et")
        WriteFile("PBX_ClientID.txt", "client")
        WriteFile("PBX_Interval.txt", "3600")
        ' An empty file is enough here; the routines need the LCU file to be present, unlike the
        ' type-13 test, which has none.
        WriteFile("DHS_LCU.exe", "")
        ' The arguments are split on spaces: the client id, the secret, and the two data file
        ' paths. None of them contains a space.
        Return New StubProcess("stubs/cloud_api_server.py", If(type = 10, "user", "client") & " se+c&r=et " & Data(users) & " " & Data(calls))
    End Function

    Private Function Records(name As String) As String()
        ' CRLF splitting drops empty entries, so a trailing line break adds no record.
        Return ReadFile(name).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>A routine 10 conversation of a customer and an agent, for the stand-in's data.</summary>
    Private Function Conversation(id As String, hoursAgo As String, agent As String) As String
        ' hoursAgo sets both times and the ani's last digits. For example, "2" gives an ani ending
        ' 18002, so each conversation's ani differs.
        Return "{'conversationEnd':'{h-" & hoursAgo & "}','conversationId':'" & id & "','conversationStart':'{h-" & hoursAgo & "}','participants':[" &
            "{'purpose':'customer','sessions':[{'ani':'tel:+3531800" & hoursAgo & "','direction':'inbound','dnis':'tel:+35312000000','mediaType':'voice','segments':1}]}," &
            "{'userId':'" & agent & "','purpose':'agent','sessions':[{'direction':'inbound','mediaType':'voice','sessionDnis':'tel:+35312000000','segments':1}]}]}"
    End Function

    <Fact>
    Public Sub Routine10CollectsTheDaysConversationsWithExtensionsOnceAndEndsItsToken()
        ' c-old, from 30 hours back, falls outside the day collected, so two records are expected.
        Using server = Cloud(10, "[{'id':'u-1','name':'Ann Lee','addresses':[{'extension':'1001'}]},{'id':'u-2','name':'Bob Ray','addresses':[{'extension':'1002'}]}]",
                             "{'conversations':[" & conversation("c-1", "2", "u-1") & "," & conversation("c-2", "1", "u-2") & "," & conversation("c-old", "30", "u-1") & "]}")
            OnUiThread(Sub()
                           Dim f = StartMain(Program)
                           ' A token delete marks the end of a run. Sixty seconds allows for the
                           ' first run after start.
                           Assert.True(PumpUntil(Function() server.Count("DELETE /api/v2/tokens/me 204") = 1, 60000))
                           ' User u-2 is saved under USERS with its hyphen turned into a space,
                           ' and the file holds the user's extension.
                           Assert.Equal("1002", ReadFile(Path.Combine("USERS", "u 2.txt")))
                           Dim found = Records("w_db_DatabaseCDR.tmp")
                           Assert.Equal(2, found.Length)
                           Assert.Contains("conversationId:c-1", found(0))
                           ' c-1, two hours back, is the first record. Its ani ends in 2, taken
                           ' from hoursAgo.
                           Assert.Contains("$LAST_userId:u 1$LAST_ext:1001$ani:tel:+35318002$", found(0))
                           Assert.Contains("$LAST_ext:1002$", found(1))
                           Tick(f, "tmrMainChat")
                           Assert.True(PumpUntil(Function() server.Count("DELETE /api/v2/tokens/me 204") = 2))
                           ' The second run ends its own token. The hand-over file still holds
                           ' exactly the first run's records, so nothing was collected twice.
                           Assert.Equal(found, Records("w_db_DatabaseCDR.tis"))
                           Assert.False(Exists("w_db_DatabaseCDR.tmp"))
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Routine10LineRules()
        OnUiThread(Sub()
                       Dim f = DefaultForm(Program, "frmMain")
                       ' A value is read up to the following comma. dnis, with no comma after it,
                       ' comes back as dnis:NA, the same form a missing key gives.
                       Assert.Equal("ani:1", Invoke(f, "FindStringUntilNextComma", "x:0,ani:1,dnis:2", "ani"))
                       Assert.Equal("dnis:NA", Invoke(f, "FindStringUntilNextComma", "x:0,ani:1,dnis:2", "dnis"))
                       Directory.CreateDirectory(Path.Combine(Folder, "USERS"))
                       ' Only u-1 has a USERS file, so the last agent, u-3, gets LAST_ext:NA.
                       WriteFile(Path.Combine("USERS", "u 1.txt"), "1001")
                       ' The first object gives FIRST_, the last with a userId LAST_, the last sessionDnis is kept and commas go.
                       Assert.Equal("conversationEnd conversationId:c-1participants=2:[]$FIRST_userId:u 1$First_ext:1001$LAST_userId:u 3$LAST_ext:NA$ani:a1$direction:inbound$dnis:d1$mediaType:voice$sessionDnis:s2$",
                                    Invoke(f, "ProcessLineForRoutine10", "conversationEnd conversationId:c-1,participants:[{userId:u-1,ani:a1,direction:inbound,dnis:d1,mediaType:voice,sessionDnis:s1,x:0},{purpose:ivr},{userId:u-3,sessionDnis:s2,x:0}]"))
                       ' A chat record is reduced to the bare marker, which the caller drops.
                       Assert.Equal("conversationEnd", Invoke(f, "ProcessLineForRoutine10", "conversationEnd conversationId:c-2,participants:[{userId:u-1,mediaType:chat,x:0}]"))
                   End Sub)
    End Sub

    ''' <summary>
    ''' The page loops of routines 10 and 14 end on a failed request (a token the cloud does not know), and routine
    ''' 10 posts the query of W_db_Specify.tis once. Run off the UI thread, which a loop that never ends would hold.
    ''' </summary>
    <Fact>
    Public Sub PageLoopsEndOnAFailedRequestAndASpecifiedQueryIsPostedOnce()
        Using server = Cloud(10, "[]", "{'conversations':[" & Conversation("c-1", "2", "u-1") & "]}")
            OnUiThread(Sub()
                           Dim f = DefaultForm(Program, "frmMain")
                           Invoke(f, "ReadFilesIntoGbl")
                           ' Routine 14 starts from now, so its page loops have no earlier data to
                           ' reach.
                           SetField(f, "gblLastCollectedValue_Routine14", Now)
                           ' Each routine runs on the thread pool with a 20-second wait. A loop
                           ' that never ends makes Wait return False, which fails the assertion
                           ' instead of hanging the test.
                           Dim ends = Function(routine As String, token As String) Threading.Tasks.Task.Run(Sub() Invoke(f, routine, token)).Wait(20000)
                           For Each routine In {"GetRoutine10_UsersList", "GetRoutine10_Data", "GetRoutine14_UsersList", "GetRoutine14_DataPSTN", "GetRoutine14_DataDirect"}
                               Assert.True(ends(routine, "ended"), routine)
                           Next
                           ' The query file covers the last 24 hours and the first page of 100.
                           ' The placeholders are expanded through Data before its text is copied.
                           WriteFile("W_db_Specify.tis", File.ReadAllText(Data("{'interval':'{h-24}/{h-0}','paging':{'pageSize':100,'pageNumber':1}}")))
                           ' A real token is obtained here, so this request succeeds, unlike the
                           ' "ended" token above.
                           Assert.True(ends("GetRoutine10_Data", CStr(Invoke(f, "GetRoutine10_Token"))))
                           Assert.True(PumpUntil(Function() server.Count("POST /api/v2/analytics/conversations/details/query 200") = 1))
                           ' Only c-1, two hours back and inside the queried interval, becomes a
                           ' record.
                           Assert.Single(Records("w_db_DatabaseCDR.tmp"))
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Routine13PrefixesEachEndpointAndResumesAfterTheLastCall()
        ' Each space-separated endpoint such as "8/0" becomes one view, with flow 8 and
        ' disposition 0.
        Dim phoneCall = Function(id As String, hoursAgo As String, endpoints As String) "{'id':'" & id & "','published':'{h-" & hoursAgo & "}+00:00','ownerId':'7','ownerName':'Ann','phoneCallView':[" &
            String.Join(",", endpoints.Split(" "c).Select(Function(e) "{'flow':" & e.Replace("/", ",'disposition':") & ",'source':'201','destination':'0871234567'}")) & "]}"
        ' The saved last id is 24 hours back, so call 100, from 30 hours back, is not collected.
        WriteFile("w_db_Lastid.tis", Now.AddHours(-24).ToString("yyyy-MM-dd HH:mm:ss"))
        Using server = Cloud(13, "[]", "{'phoneCalls':[" & String.Join(",", phoneCall("101", "5", "8/0 8/0"), phoneCall("102", "4", "8/3"), phoneCall("103", "3", "4/0 4/0 4/2"),
                                                                        phoneCall("104", "2", "2/0 2/0"), phoneCall("105", "1", "2/1 2/1"), phoneCall("100", "30", "8/0")) & "]}")
            OnUiThread(Sub()
                           Dim f = StartMain(Program)
                           Assert.True(PumpUntil(Function() Exists("LastData.tis"), 60000))
                           Dim found = Records("w_db_DatabaseCDR.tmp")
                           ' The five calls in range have 2+1+3+2+2 = 10 views. The far ends of
                           ' calls 104 and 105 are set aside, which leaves 8 records, each
                           ' starting with its own one-letter prefix.
                           Assert.Equal({"I", "S", "U", "O", "T", "A", "E", "C"}, found.Select(Function(r) r.Substring(0, 1)).ToArray())
                           Assert.StartsWith("I,ANSWERED,id:101,published:" & Now.AddHours(-5).ToString("yyyy-MM-dd") & "T", found(0))
                           Assert.EndsWith(",ownerId:7,ownerName:Ann,flow:8,disposition:0,source:201,destination:0871234567", found(0))
                           ' The far end of an answered or unanswered extension call goes to UnusedData.txt.
                           Assert.Equal(2, Regex.Matches(ReadFile("UnusedData.txt"), "->id:10[45],").Count)
                           Tick(f, "tmrMainChat")
                           ' The second run asks for the history again. Afterwards the .tmp has
                           ' been handed over and LastData.tis still holds 8 lines, so no call was
                           ' taken twice.
                           Assert.True(PumpUntil(Function() server.Count("GET /uapi/phoneCalls/@me/@all/@history 200") = 2))
                           Assert.False(Exists("w_db_DatabaseCDR.tmp"))
                           Assert.Equal(8, Records("LastData.tis").Length)
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Routine14ListsUsersAndCollectsPstnAndDirectCallsOnceAndAWrongSecretCollectsNothing()
        Const ann As String = "22222222-bbbb-4000-8000-000000000001", bob As String = "22222222-bbbb-4000-8000-000000000002"
        ' The employee id is E followed by the id's final character, such as E1. The extension
        ' comes from between the MAN markers, so "MAN201MAN" gives 201.
        Dim user = Function(id As String, name As String, extension As String) "{'id':'" & id & "','displayName':'" & name & "','employeeId':'E" & id.Substring(35) & "','department':'Sales'," &
            "'onPremisesExtensionAttributes':{'extensionAttribute1':'" & extension & "'},'mail':'x@example.com'}"
        Dim pstn = Function(id As String, userId As String, daysAgo As String) "{'id':'" & id & "','callId':'call-" & id & "','userId':'" & userId & "','userPrincipalName':'x@example.com','userDisplayName':'X'," &
            "'startDateTime':'{d-" & daysAgo & "}Z','duration':120,'callType':'user_out','calleeNumber':'+353180000" & daysAgo & "','callerNumber':'+35312000201'}"
        Dim direct = Function(id As String) "{'id':'" & id & "','userId':'" & bob & "','startDateTime':'{d-1}Z','duration':60,'callType':'ByotIn','successfulCall':true,'callerNumber':'+35318000004'}"
        ' p-2's user is not in the list, so it becomes "Ext not found". p-old, six days back, is
        ' skipped. That leaves 3 PSTN calls plus 3 direct calls, 6 records in all.
        Using server = Cloud(14, "[" & user(ann, "Ann Lee", "MAN201MAN") & "," & user(bob, "Bob Ray", "MAN202MAN") & "," & user("22222222-bbbb-4000-8000-000000000003", "Carol Day", "none") & "]",
                             "{'getPstnCalls':[" & pstn("p-1", ann, "1") & "," & pstn("p-2", "99999999-bbbb-4000-8000-000000000009", "1") & "," & pstn("p-old", ann, "6") & "," & pstn("p-3", bob, "1") & "]," &
                             "'getDirectRoutingCalls':[" & direct("d-1") & "," & direct("d-2") & "," & direct("d-3") & "]}")
            OnUiThread(Sub()
                           Dim f = StartMain(Program)
                           Assert.True(PumpUntil(Function() Exists("LastData.tis"), 60000))
                           ' By the time LastData.tis exists, the users list has been requested
                           ' twice.
                           Assert.True(PumpUntil(Function() server.Count("GET /beta/users 200") = 2))
                           ' The extension stands between the two MANs and the employee id keeps its quotes; no extension is 9999.
                           Assert.Contains(ann & ",Ann Lee" & Space(23) & ",""E1""" & Space(11) & ",201,Sales" & New String(Chr(0), 25) & vbCrLf, ReadFile(Path.Combine("USER_LIST", "Good_User_List.txt")))
                           Assert.Contains(",Carol Day" & Space(21) & ",""E3""" & Space(11) & ",9999,", ReadFile(Path.Combine("USER_LIST", "Bad_User_List.txt")))
                           Assert.Equal("202", ReadFile(Path.Combine("USERS", bob.Replace("-", " ") & ".txt")))
                           Dim found = Records("w_db_DatabaseCDR.tmp")
                           Assert.Equal(6, found.Length)
                           ' {d-1} puts the start at noon yesterday, written with a trailing Z.
                           Assert.StartsWith("PSTN,201,callType:user_out,startDateTime:" & Today.AddDays(-1).ToString("yyyy-MM-dd") & "T12:00:00Z,duration:120,calleeNumber:+3531800001,", found(0))
                           Assert.StartsWith("PSTN,Ext not found,", found(1))
                           ' Two calls a page: each list's second page comes from the first's @odata.nextLink.
                           Assert.StartsWith("PSTN,202,callType:user_out,", found(2))
                           Assert.StartsWith("PSTN,202,callType:ByotIn,", found(3))
                           ' Direct calls carry blank principal and display names, followed by the
                           ' user id with its hyphens turned into spaces.
                           Assert.EndsWith(",id:d-1,userPrincipalName:,userDisplayName:,successfulCall:true," & bob.Replace("-", " ") & ",", found(3))
                           Assert.Contains(",id:d-3,", found(5))
                           Tick(f, "tmrMainChat")
                           Assert.False(Exists("w_db_DatabaseCDR.tmp"))
                           ' What routine 14 collects is what it saves.
                           Assert.Equal(6, Records("LastData.tis").Length)
                           ' A wrong secret, with debugging on, must make the next run collect
                           ' nothing.
                           WriteFile("PBX_Password.txt", "wrong")
                           WriteFile("usedebug.tis", "")
                           Invoke(f, "ReadFilesIntoGbl")
                           Tick(f, "tmrMainChat")
                           ' The token request is refused with 401, yet the users list is still
                           ' fetched again, bringing the count to 4, and the debug file records
                           ' the blank token.
                           Assert.True(PumpUntil(Function() server.Count("POST /user/oauth2/v2.0/token 401") = 1))
                           Assert.True(PumpUntil(Function() server.Count("GET /beta/users 200") = 4))
                           Assert.Contains("Routine 14 - token blank/problem detected PROB", ReadFile("DebugDataForHTTP.tis"))
                       End Sub)
        End Using
    End Sub
End Class
