' Collects call detail records from a PBX over TCP and hands them to a companion program through
' files in the install folder. Load reads port, address and routine number from text files, allows
' one instance per folder through a named semaphore, then opens an AsyncSocket. Socket events pass
' through SetText, which moves them to the form's thread and feeds Routine1; that handler builds
' gbl_CDR and acknowledges each piece. The sending tick sends ENQ when a record is wanted, passes
' a finished record to PassCDRToLCU, and reconnects while no socket exists. A separate
' authentication tick trades heartbeat files with the companion and sets canprocess, which gates
' the sending tick.
Imports System.IO.Ports
Imports System.Threading
Imports System.IO
Imports DranoliaTCPIP.BridaVia.Sockets

Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents, so each new AsyncSocket assigned here is wired to the handlers below.
    ''' It is set to Nothing after a disconnect or a failed connect, and the sending tick reads that
    ''' as the signal to connect again.
    ''' </summary>
    Private WithEvents _socket As AsyncSocket
    Dim gbl_AlreadyRunning As Boolean = False
    ''' <summary>
    ''' Kept in a field so the named semaphore stays open for as long as this instance runs, which
    ''' is what later instances detect.
    ''' </summary>
    Dim TheFirstSemaphore As Threading.Semaphore = Nothing
    Public gbl_RoutineNumber As Integer = 0
    Public gbl_IPAddress As String = ""
    ''' <summary>
    ''' Raw text from PBX_IPAddr.txt. When it does not start with a digit it is treated as a host
    ''' name, and checkip resolves it into gbl_IPAddress on each connect.
    ''' </summary>
    Public gbl_IPAddressFromFile As String = ""
    Public gbl_Port As Integer = 0
    Dim gbl_UseDebug As Boolean
    Dim gbl_IamConnected As Boolean = False
    ''' <summary>
    ''' True when the next poll should send ENQ. It is cleared after a successful ENQ and set again
    ''' by a finished record, a NAK or the Welcome text.
    ''' </summary>
    Dim MustGetNextRec As Boolean = True
    ''' <summary>
    ''' Time of the last successful ENQ. The sending tick ends the process when this is over 5
    ''' minutes old while connected.
    ''' </summary>
    Dim gbl_LastEnq As Date
    Dim gbl_CDRCount As Decimal
    Dim gbl_LastCDR As Date
    Dim gbl_GotCDR As Boolean = False
    Dim gbl_CDR As String = ""
    ''' <summary>
    ''' "YES" lets the sending tick run a routine. Any other text is shown as the reason, and the
    ''' buffered record is dropped. Only tmrAuthentication_Tick changes it.
    ''' </summary>
    Dim canprocess As String = "YES"
    ''' <summary>
    ''' Time of the last accepted heartbeat file. After 188 s without one, canprocess becomes
    ''' "Heartbeat not received".
    ''' </summary>
    Dim gbl_LastHeartBeat As Date

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ' Under Mono a quit taken by a tick's DoEvents leaves Application.Run waiting with no window, so the process ends here.
    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        End
    End Sub

    Private Sub PasswordToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasswordToolStripMenuItem.Click
        Dim PasswordEntered As String = ""
        PasswordEntered = InputBox("Please enter your password", "Password required")
        ' Trimmed and upper-cased so the comparison ignores case and surrounding spaces. A
        ' cancelled InputBox gives an empty string.
        PasswordEntered = PasswordEntered.Trim.ToUpper
        If PasswordEntered = "CHANGEME" Then
        End If
    End Sub

    ''' <summary>
    ''' Returns "COMPLETE" for any action, even one that is neither ENQ nor ACK, or "ERROR:" plus
    ''' the message when Send throws. A Nothing _socket also throws here and ends up as an ERROR
    ''' result. The poll routines resend ENQ on a later tick unless the result is COMPLETE.
    ''' </summary>
    Private Function SendToServer(Action As String) As String
        Dim result As String = ""
        Try
            If Action = "ENQ" Then
                _socket.Send("", "ENQ")
                lstScreen.Items.Insert(0, Now.ToString("HH:mm:ss.fff") & "ENQ Sent")
            End If
            If Action = "ACK" Then
                _socket.Send("", "ACK")
            End If
            result = "COMPLETE"
        Catch ex As Exception
            result = "ERROR:" & ex.Message
            WriteToDebug("Got an error. Sending " & Action & "=" & ex.Message)
        End Try
        Return result
    End Function
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim AppVer As String = " Ver 2024 10 A"
        Me.Text &= " - " & AppVer
        ' A relative name, so it is looked up in the current working directory. The upper-case
        ' title shows at a glance that debug logging is on.
        If My.Computer.FileSystem.FileExists("usedebug.brarerix") Then
            gbl_UseDebug = True
            Me.Text = Me.Text.ToUpper
        End If

        ' When another instance started from the same folder holds the semaphore, this one quits
        ' before it reads settings or connects.
        If Create_Check_Semaphore() = True Then
            gbl_AlreadyRunning = False
        Else
            gbl_AlreadyRunning = True
        End If
        If gbl_AlreadyRunning = True Then
            ' Application.Exit does not end Load by itself, so Exit Sub is needed to skip the
            ' rest.
            Application.Exit()
            'only have 1 instance of this running at any 1 time. - if you want to have multiple instances then take this code off
            Exit Sub
        End If
        WriteToDebug("Application Started")
        GetAllApplicationSettings()
        lstScreen.Items.Clear()
        gbl_IamConnected = False
        gbl_GotCDR = False
        gbl_CDR = ""
        ' Needs both a non-empty address and a port of at least 1. Otherwise the password and
        ' settings dialogs run, and a wrong password ends the program.
        If gbl_IPAddress <> "" And gbl_Port >= 1 Then
            'all good
        Else
            If GetSettingsForm(True) = True Then

            Else
                Application.Exit()
                Exit Sub
            End If

        End If
        ' The first authentication tick fires 10 ms after load. After that it rearms itself every
        ' 5 s.
        tmrAuthentication.Interval = 10
        tmrAuthentication.Enabled = True

        ConnectToPbx()
    End Sub

    ''' <summary>
    ''' Connects at the start and again from the sending tick while no connection stands.
    ''' </summary>
    Private Sub ConnectToPbx()
        Try
            If IsNumeric(Mid(gbl_IPAddressFromFile, 1, 1)) = False Then
                gbl_IPAddress = checkip(gbl_IPAddressFromFile)
            End If
            _socket = New AsyncSocket
            _socket.Connect(gbl_IPAddress, gbl_Port)
        Catch ex As Exception
            WriteToDebug("Failed to make a connection:" & ex.Message)
            If IsNumeric(Mid(gbl_IPAddressFromFile, 1, 1)) = False Then
                WriteToDebug("Resolving address of :" & gbl_IPAddressFromFile)
                gbl_IPAddress = checkip(gbl_IPAddressFromFile)
            Else
                WriteToDebug("Just an IP Connection could not be made to: " & gbl_IPAddressFromFile)
            End If
            ' Cleared, so the sending tick tries again.
            _socket.Close()
            _socket = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first address DNS gives for the name, which may be IPv4 or IPv6. A failed
    ''' lookup, or an empty address list that makes ip(0) throw, gives "".
    ''' </summary>
    Private Function checkip(dynadd As String) As String
        Dim result As String = ""
        Dim ips As Net.IPHostEntry
        Dim ip As Net.IPAddress()
        Try
            ips = Net.Dns.GetHostEntry(dynadd)
            ip = ips.AddressList
            result = ip(0).ToString
        Catch ex As Exception
            result = ""
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns True only when the password form gives the expected password. The settings form then
    ''' runs and the values are reloaded from the text files. The default form instances are
    ''' disposed after use, so each call gets fresh ones.
    ''' </summary>
    Private Function GetSettingsForm(Optional mustdisplaymessage As Boolean = False) As Boolean
        Dim result As Boolean = False
        If mustdisplaymessage = True Then
            MessageBox.Show("It appears that some settings are missing/need to be confirmed.", "Missing settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        frmPassword.ShowDialog()
        Dim pwd As String = frmPassword.PasswordEntered
        frmPassword.Dispose()
        If pwd.ToUpper = "CHANGEME" Then
            frmSettings.ShowDialog()
            frmSettings.Dispose()
            result = True
            GetAllApplicationSettings()
        End If
        Return result
    End Function
    ''' <summary>
    ''' Appends a timestamped ASCII line only when debug mode is on. A SpecialReason sends the line
    ''' to a file of its own; for example, "AUTH" writes to DebugDataForTCPIP_AUTH.brarerix in the
    ''' working directory.
    ''' </summary>
    Private Sub WriteToDebug(TextToWrite As String, Optional ByVal SpecialReason As String = "")
        If gbl_UseDebug = True Then
            If SpecialReason = "" Then
                My.Computer.FileSystem.WriteAllText("DebugDataForTCPIP.brarerix", Now.ToString("yyyy-MM-dd HH:mm:ss") & ": " & TextToWrite & vbCrLf, True, System.Text.Encoding.ASCII)
            Else
                My.Computer.FileSystem.WriteAllText("DebugDataForTCPIP_" & SpecialReason & ".brarerix", Now.ToString("yyyy-MM-dd HH:mm:ss") & ": " & TextToWrite & vbCrLf, True, System.Text.Encoding.ASCII)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The semaphore name comes from the install path, so each folder allows one instance. For
    ''' example, "C:\App" gives "CAPPDRANOLIATCPIP.EXE", because "\" is a namespace separator in
    ''' kernel object names. If the constructor throws, MutexCreated stays False and the instance
    ''' counts as already running.
    ''' </summary>
    Private Function Create_Check_Semaphore() As Boolean
        Dim SemName As String = ""
        SemName = Application.StartupPath & "DranoliaTCPIP.exe"
        SemName = SemName.Replace("\", "")
        SemName = SemName.Replace(":", "")
        SemName = SemName.ToUpper
        Dim MutexCreated As Boolean
        Try
            TheFirstSemaphore = New Semaphore(1, 1, SemName, MutexCreated)
        Catch ex As System.Exception
        End Try
        If MutexCreated = True Then
            Create_Check_Semaphore = True
        Else
            'this means that the semaphore already exists which basically means that an instance of the application is already running so exit this instance
            Create_Check_Semaphore = False
        End If
    End Function

    ''' <summary>
    ''' Each setting falls back on its own. A missing or unreadable port gives 0, a missing address
    ''' gives "", and a missing or unreadable routine gives -1. The value -1 matches no routine, so
    ''' incoming data is ignored and no ENQ is sent.
    ''' </summary>
    Private Sub GetAllApplicationSettings()
        WriteToDebug("START GetAllApplicationSettings")
        Try
            If My.Computer.FileSystem.FileExists("PBX_Port.txt") Then
                ' CInt follows VB conversion rules: " 5060 " becomes 5060 after trimming, "5060.6"
                ' rounds to 5061, and "abc" throws, which gives 0.
                gbl_Port = CInt(My.Computer.FileSystem.ReadAllText("PBX_Port.txt", System.Text.Encoding.ASCII).TrimStart().TrimEnd)
            Else
                gbl_Port = 0
            End If
        Catch ex As Exception
            gbl_Port = 0
        End Try

        Try
            If My.Computer.FileSystem.FileExists("PBX_IPAddr.txt") Then
                gbl_IPAddress = My.Computer.FileSystem.ReadAllText("PBX_IPAddr.txt", System.Text.Encoding.ASCII).TrimStart().TrimEnd
                ' The raw text is kept so that each reconnect can resolve the host name again
                ' after gbl_IPAddress has been replaced by an address.
                gbl_IPAddressFromFile = gbl_IPAddress
            Else
                gbl_IPAddress = ""
            End If
        Catch ex As Exception
            gbl_IPAddress = ""
        End Try
        Try
            ssConnectedIPAddressPort.Text = "PBX=" & gbl_IPAddress & ":" & gbl_Port.ToString
        Catch ex As Exception
            ssConnectedIPAddressPort.Text = "Unknown"
        End Try
        Try
            If My.Computer.FileSystem.FileExists("PBX_Routine.txt") Then
                Dim STemp As String = ""
                STemp = My.Computer.FileSystem.ReadAllText("PBX_Routine.txt", System.Text.Encoding.ASCII).TrimStart().TrimEnd
                gbl_RoutineNumber = CInt(STemp)
            Else
                gbl_RoutineNumber = -1
            End If
        Catch ex As Exception
            gbl_RoutineNumber = -1
        End Try
        WriteToDebug("END GetAllApplicationSettings")
    End Sub
    Private Sub _socket_socketDataArrival(ByVal SocketID As String, ByVal SocketData As String) Handles _socket.socketDataArrival
        SetText(SocketData & vbNewLine)
    End Sub

    Private Sub _socket_socketDisconnected(ByVal SocketID As String) Handles _socket.socketDisconnected
        ' Routine1 looks for this exact wording to drop the session and clear the socket. Changing
        ' it here stops reconnecting.
        SetText("You have been disconnected" & vbCrLf)
    End Sub

    Private Sub _socket_socketConnected(ByVal SocketID As String) Handles _socket.socketConnected
        SetText("Connected To Server..." & vbNewLine)
    End Sub


    Public Delegate Sub SetTextCallback(ByVal [text] As String)

    Private Sub SetText(ByVal [text] As String)

        ' Socket events may arrive on another thread. Invoke runs SetText again on the thread that
        ' owns lstScreen and waits for it, so Routine1 works on the same thread as the form's
        ' controls.
        If Me.lstScreen.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetText)
            Me.lstScreen.Invoke(d, New Object() {[text]})
        Else
            Dim WorkingString As String = ""
            WorkingString = [text]
            ' Only routine 1 turns incoming text into record data.
            If gbl_RoutineNumber = 1 Then
                Routine1(WorkingString)
            End If
            If gbl_RoutineNumber = 2 Then

            End If
        End If

    End Sub
    ''' <summary>
    ''' Receives both PBX data and the connection messages made by the socket handlers, and tells
    ''' them apart only by their wording.
    ''' </summary>
    Private Sub Routine1(WorkingString As String)
        ' The welcome text marks the session live, and the sending tick leaves the 10 s pace of
        ' reconnecting. It is blanked so it is never appended to a record.
        If WorkingString.Contains("Welcome") Then
            gbl_IamConnected = True
            MustGetNextRec = True
            tmrCheckSending.Interval = 500
            WorkingString = ""
        End If

        ' Each non-empty piece that arrives while connected is appended after trimming, then
        ' acknowledged. For example, "A1 " followed by " B2" builds "A1B2", and the line break
        ' SetText adds is trimmed away.
        If WorkingString <> "" And gbl_IamConnected = True And gbl_GotCDR = False And Not WorkingString.Contains("You have been disconnected") Then
            gbl_CDR &= WorkingString.Trim
            'all data is good
            SendToServer("ACK")
        End If

        ' Disconnect text reaches here through _socket_socketDisconnected and SetText, for a dropped
        ' line or a failed connection. The partial record goes and the socket is closed and cleared,
        ' so the sending tick connects again.
        If WorkingString.Contains("You have been disconnected") Then
            My.Computer.FileSystem.WriteAllText("DisconnectionLog.txt", Now.ToString("yyyy-MM-dd HH:mm:ss") & ": Disconnect message recieved (You have been disconnected)" & vbCrLf, True)
            gbl_IamConnected = False
            gbl_CDR = ""
            _socket.Close()
            _socket = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs one branch for the current state. When connected with canprocess "YES", it polls the
    ''' routine every 500 ms. When connected but blocked, it clears the buffer and waits 10 s. When
    ''' disconnected with no socket, it reconnects. When disconnected while a socket is still set,
    ''' it does nothing until that socket is cleared.
    ''' </summary>
    Private Sub tmrCheckSending_Tick(sender As Object, e As EventArgs) Handles tmrCheckSending.Tick

        If gbl_IamConnected = True Then
            If canprocess.ToUpper = "YES" Then
                If gbl_RoutineNumber = 1 Then
                    CheckSending_Routine1()
                    ' gbl_LastEnq changes only on a successful ENQ, and a new ENQ goes out only
                    ' after a record or NAK ends the last one. So a PBX that sends neither for
                    ' over 5 minutes ends the process.
                    If gbl_LastEnq.AddMinutes(5) < Now Then
                        WriteToDebug("gbl_LastEnd has expired - a")
                        Application.Exit()
                        WriteToDebug("gbl_LastEnd has expired - b")
                        Exit Sub
                    End If
                End If
                If gbl_RoutineNumber = 2 Then
                    CheckSending_Routine2()
                    If gbl_LastEnq.AddMinutes(5) < Now Then
                        WriteToDebug("gbl_LastEnd has expired - a")
                        Application.Exit()
                        WriteToDebug("gbl_LastEnd has expired - b")
                        Exit Sub
                    End If
                End If
                If gbl_RoutineNumber = 3 Then
                End If
                ' Set back to 500 ms on each pass, which undoes the 10 s pace of the other
                ' branches.
                tmrCheckSending.Interval = 500
            Else
                WriteToScreen("Cannot Proceess: " & canprocess)
                gbl_CDR = ""
                ' While blocked, gbl_CDR is cleared every 10 s, so anything received in the
                ' meantime is thrown away.
                tmrCheckSending.Interval = 10000
            End If
        ElseIf _socket Is Nothing Then
            ' Not connected and the last try has ended: a new connection every 10 s, a host name
            ' resolved again as at the start.
            ConnectToPbx()
            tmrCheckSending.Interval = 10000
        End If
    End Sub
    ''' <summary>
    ''' Puts the newest line at the top. When the list reaches 25 entries the five oldest are
    ''' removed; for example, the 25th line brings it back to 20. Lines inserted directly elsewhere
    ''' are not trimmed.
    ''' </summary>
    Private Sub WriteToScreen(TextToWrite As String)
        lstScreen.Items.Insert(0, Now.ToString("HH:mm:ss.fff") & ">" & TextToWrite)
        If lstScreen.Items.Count >= 25 Then
            lstScreen.Items.RemoveAt(lstScreen.Items.Count - 1)
            lstScreen.Items.RemoveAt(lstScreen.Items.Count - 1)
            lstScreen.Items.RemoveAt(lstScreen.Items.Count - 1)
            lstScreen.Items.RemoveAt(lstScreen.Items.Count - 1)
            lstScreen.Items.RemoveAt(lstScreen.Items.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' One polling step. It sends ENQ when a record is wanted, then checks the buffer Routine1
    ''' fills. A buffer ending in EOT (ChrW(4)) is a whole record: it is handed on, shown and
    ''' counted, and the next ENQ is armed. A buffer ending in NAK (ChrW(21)) is dropped, and the
    ''' ENQ goes out again on the next tick.
    ''' </summary>
    Private Sub CheckSending_Routine1()
        If MustGetNextRec = True Then
            WriteToDebug("1|Must Get next Record")
            Dim result As String = ""
            result = SendToServer("ENQ")
            If result = "COMPLETE" Then
                WriteToDebug("1a|Must Get next Record")
                gbl_LastEnq = Now
                MustGetNextRec = False
            Else
                WriteToDebug("1b|DID NOT SEND ENQ:" & result)
                'dont do anything here just wait until the timer cycles again before sending the message again
            End If
        End If
        ' Trimmed before the test, so spaces or line breaks after the EOT still count as a
        ' finished record.
        If gbl_CDR.Trim.EndsWith(ChrW(4)) Then
            gbl_CDR = gbl_CDR.TrimStart().TrimEnd
            WriteToDebug("2|Got ChrW")
            WriteToDebug("3|" & gbl_CDR & "|")
            ' PassCDRToLCU writes gbl_CDR and not its argument. gbl_CDR must still hold the record
            ' here and be cleared only afterwards.
            PassCDRToLCU(gbl_CDR)
            WriteToScreen("               " & gbl_CDR)
            gbl_CDRCount += 1
            gbl_LastCDR = Now
            gbl_CDR = ""
            WriteToDebug("4|Cleared the GBL CDR")
            MustGetNextRec = True
            ssLastCDR.Text = "Last CDR: " & gbl_LastCDR.ToString("yyyy-MM-dd HH:mm:ss")
            ' Lime marks a new record. tmrChangeColour sets the colour back on its next tick.
            ssLastCDR.BackColor = Color.Lime
            tmrChangeColour.Enabled = True
            ' The Decimal count is shown with no decimal places.
            ssTotalCDR.Text = "CDR Count: " & gbl_CDRCount.ToString("0")
            WriteToDebug("5|Updated the Stats")

        End If
        If gbl_CDR.Trim.EndsWith(ChrW(21)) Then
            WriteToDebug("6|Got NAK")
            gbl_CDR = ""
            MustGetNextRec = True
            lstScreen.Items.Insert(0, Now.ToString("HH:mm:ss.fff") & "GOT A NAK")
            WriteToDebug("6|Finished the got NAK")
        End If
    End Sub

    ''' <summary>
    ''' Same polling steps as CheckSending_Routine1, used when the routine number is 2. It is a
    ''' separate copy, so a change to one does not reach the other.
    ''' </summary>
    Private Sub CheckSending_Routine2()
        If MustGetNextRec = True Then
            WriteToDebug("1|Must Get next Record")
            Dim result As String = ""
            result = SendToServer("ENQ")
            If result = "COMPLETE" Then
                WriteToDebug("1a|Must Get next Record")
                gbl_LastEnq = Now
                MustGetNextRec = False
            Else
                WriteToDebug("1b|DID NOT SEND ENQ:" & result)
                'dont do anything here just wait until the timer cycles again before sending the message again
            End If
        End If
        If gbl_CDR.Trim.EndsWith(ChrW(4)) Then
            gbl_CDR = gbl_CDR.TrimStart().TrimEnd
            WriteToDebug("2|Got ChrW")
            WriteToDebug("3|" & gbl_CDR & "|")
            PassCDRToLCU(gbl_CDR)
            WriteToScreen("               " & gbl_CDR)
            gbl_CDRCount += 1
            gbl_LastCDR = Now
            gbl_CDR = ""
            WriteToDebug("4|Cleared the GBL CDR")
            MustGetNextRec = True
            ssLastCDR.Text = "Last CDR: " & gbl_LastCDR.ToString("yyyy-MM-dd HH:mm:ss")
            ssLastCDR.BackColor = Color.Lime
            tmrChangeColour.Enabled = True
            ssTotalCDR.Text = "CDR Count: " & gbl_CDRCount.ToString("0")
            WriteToDebug("5|Updated the Stats")

        End If
        If gbl_CDR.Trim.EndsWith(ChrW(21)) Then
            WriteToDebug("6|Got NAK")
            gbl_CDR = ""
            MustGetNextRec = True
            lstScreen.Items.Insert(0, Now.ToString("HH:mm:ss.fff") & "GOT A NAK")
            WriteToDebug("6|Finished the got NAK")
        End If
    End Sub

    Private Sub PassCDRToLCU(DataToPass As String)
        ' Records pile up in the .tmp file. It is renamed to .brarerix only after the companion has
        ' taken the previous one, so several records can arrive in one batch. The append must come
        ' before the rename so the current record is included.
        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_db_DatabaseCDR.tmp", gbl_CDR & vbCrLf, True, System.Text.Encoding.ASCII)
        If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_DatabaseCDR.brarerix") = False And My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_DatabaseCDR.tmp") = True Then
            My.Computer.FileSystem.RenameFile(Application.StartupPath & "\w_db_DatabaseCDR.tmp", "w_db_DatabaseCDR.brarerix")
        End If

    End Sub

    ''' <summary>
    ''' A one-shot tick: it turns itself off after restoring the colour, and the next record turns
    ''' it on again.
    ''' </summary>
    Private Sub tmrChangeColour_Tick(sender As Object, e As EventArgs) Handles tmrChangeColour.Tick
        ssLastCDR.BackColor = SystemColors.Control
        tmrChangeColour.Enabled = False
    End Sub

    ''' <summary>
    ''' The sending tick is paused while the modal dialogs run, so no poll or reconnect happens
    ''' during the change. An open socket is kept, so a new address or port takes effect only on the
    ''' next connect.
    ''' </summary>
    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        tmrCheckSending.Enabled = False
        GetSettingsForm(False)
        tmrCheckSending.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs one heartbeat exchange with the companion, then rearms itself for 5 s. It publishes
    ''' w_tcpip_HB.wes when none remains, then reads man_TCPIPtofile.brarerix if it is present. The
    ''' file is accepted only when its fourth comma field equals the install folder with a trailing
    ''' backslash and its third field passes a day-of-week check.
    ''' </summary>
    Private Sub tmrAuthentication_Tick(sender As Object, e As EventArgs) Handles tmrAuthentication.Tick
        ' Turned off while it runs, so the DoEvents calls below cannot start this tick again
        ' inside itself.
        tmrAuthentication.Enabled = False
        WriteToDebug("Authentication Start", "AUTH")
        Try
            ' On one named machine the exchange is skipped and processing is allowed. Exit Sub
            ' also skips the rearm at the end, so on that machine this tick runs only once.
            If My.Computer.Name = "DEVPC" Then
                tsDranoliaHB.Text = "Temp HB :" & Now.ToString("HH:mm:ss")
                canprocess = "YES"
                gbl_LastHeartBeat = Now
                Exit Sub
            Else
                ' Bump is shown while the exchange runs and set back to RaisedOuter after the 500
                ' ms sleep. DoEvents repaints the border each time.
                tsDranoliaHB.BorderStyle = Border3DStyle.Bump
                Application.DoEvents()
                If Not My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_tcpip_HB.wes") Then
                    WriteToDebug("Auth (010) - Sending HB to LCU ", "AUTH")
                    Try
                        ' The heartbeat is written to .tmp and then renamed, so the .wes name only
                        ' ever holds a complete file. A leftover .tmp is removed first, and any
                        ' failure is ignored until the next tick.
                        If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_tcpip_HB.tmp") Then
                            My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\w_tcpip_HB.tmp")
                        End If
                        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_tcpip_HB.tmp", Now.ToString("yyyy-MM-dd HH:mm:ss"), False, System.Text.Encoding.ASCII)
                        My.Computer.FileSystem.RenameFile(Application.StartupPath & "\w_tcpip_HB.tmp", "w_tcpip_HB.wes")
                    Catch ex As Exception

                    End Try

                End If
                If My.Computer.FileSystem.FileExists(Application.StartupPath & "\man_TCPIPtofile.brarerix") = True And (canprocess = "YES" Or canprocess = "Heartbeat not received") Then
                    'we have something to open and check
                    Try
                        ' The file is moved to .tmp before it is read. If the move fails, the tick
                        ' retries in 5 s and leaves canprocess unchanged.
                        If My.Computer.FileSystem.FileExists(Application.StartupPath & "\man_TCPIPtofile.tmp") Then
                            My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\man_TCPIPtofile.tmp")
                        End If
                        My.Computer.FileSystem.RenameFile(Application.StartupPath & "\man_TCPIPtofile.brarerix", "man_TCPIPtofile.tmp")
                    Catch ex As Exception
                        WriteToDebug("Auth Caught Ex (008) - " & ex.Message, "Auth")
                        tmrAuthentication.Interval = 5000
                        tmrAuthentication.Enabled = True
                        Exit Sub
                    End Try
                    Dim fl As String
                    Try
                        fl = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\man_TCPIPtofile.tmp")
                        My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\man_TCPIPtofile.tmp")
                    Catch ex As Exception
                        WriteToDebug("Auth Caught Ex (007) - " & ex.Message, "Auth")
                        fl = ""
                    End Try
                    If fl <> "" Then
                        Dim Sarray() As String
                        Sarray = fl.Split(",")
                        ' A file with fewer than four fields, or a third field that is not a
                        ' number, throws. The outer handler logs it and rearms the tick, leaving
                        ' canprocess as it was and the .tmp already deleted.
                        If Sarray(3).TrimStart().TrimEnd.ToUpper = (Application.StartupPath & "\").ToUpper Then
                            WriteToDebug("Auth (004) - Got Valid file checking second check", "Auth")
                            ' DayOfWeek runs from 0 for Sunday to 6 for Saturday. On a Wednesday
                            ' (3), 3 + 1 = 4, so the third field must parse to 92.
                            If Now.DayOfWeek + 1 = CInt(Sarray(2).TrimStart().TrimEnd) - 88 Then
                                WriteToDebug("Auth (005) - Passed Second check", "Auth")
                                tsDranoliaHB.Text = "HB Received:" & Now.ToString("HH:mm:ss")
                                canprocess = "YES"
                                gbl_LastHeartBeat = Now
                            Else
                                WriteToDebug("Auth (006) - Failed Second Check", "Auth")
                                canprocess = "Heartbeat not received"
                                tsDranoliaHB.Text = "Invalid Heartbeat"
                            End If
                        Else
                            canprocess = "Heartbeat not received"
                            tsDranoliaHB.Text = "Invalid Heartbeat"
                            WriteToDebug("Auth (003) - Got An invalid File", "Auth")
                        End If
                        Try
                            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\man_TCPIPtofile.tmp") Then
                                My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\man_TCPIPtofile.tmp")
                            End If
                        Catch ex As Exception
                            tmrAuthentication.Interval = 5000
                            tmrAuthentication.Enabled = True
                            Exit Sub
                        End Try
                    End If
                Else
                    ' With no new file, a heartbeat up to 188 s old is still good.
                    ' gbl_LastHeartBeat starts as the default Date, far in the past, so a first
                    ' tick that finds no file blocks processing at once.
                    If gbl_LastHeartBeat.AddSeconds(188) < Now Then
                        WriteToDebug("Auth (002) - Last Heart Beat timedout", "Auth")
                        canprocess = "Heartbeat not received"
                        tsDranoliaHB.Text = "Invalid Heartbeat"
                    End If
                End If
                System.Threading.Thread.Sleep(500)
                tsDranoliaHB.BorderStyle = Border3DStyle.RaisedOuter
                Application.DoEvents()
            End If

        Catch ex As Exception
            ' Any exception above lands here, including bad file contents and a failed rename in
            ' PassCDRToLCU's caller chain. The tick rearms either way.
            WriteToDebug("Auth Caught Ex (001) - " & ex.Message, "Auth")
            tmrAuthentication.Interval = 5000
            tmrAuthentication.Enabled = True
        End Try
        WriteToDebug("Authentication Finish", "Auth")


        ' Every path that does not leave by Exit Sub rearms here with a 5 s period.
        tmrAuthentication.Interval = 5000
        tmrAuthentication.Enabled = True
    End Sub

End Class
