' Runs a polling window that works with a companion program only through files in the startup
' folder, most of them written under a .tmp name and renamed once complete, so a reader never sees
' half a file. At load a named semaphore allows one copy per folder and the settings are read. Two
' self-rearming timers then start: tmrAuthentication writes a heartbeat file and reads an answer
' file whose fields set canprocess, while tmrMainChat hands on collected data and calls the
' routine picked by gbl_PBXType. The main tick closes the form as soon as canprocess is not "YES",
' so an answer file must be accepted early. Each tick turns its own timer off on entry and back on
' at the end, so DoEvents inside a tick cannot start a second run of it.
Imports System.Text.Encoding
Imports System.Math
Imports System.Threading
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set at load only when the stored credentials are complete: True if DHS_LCU.exe is found in
    ''' the current directory, not the startup path. Types 10, 13 and 14 run only when it is True.
    ''' </summary>
    Private LCUPresent As Boolean
    Public gbl_IPAddr As String
    Public gbl_interval As Int32
    ''' <summary>
    ''' Starts ten years back so the status bar has no real time to show until the first main tick
    ''' sets it to Now.
    ''' </summary>
    Private gbl_LastConn As Date
    Private gblAlreadyRunning As Boolean
    Private TheFirstSemaphore As Semaphore
    Private Const Gbl_TheMainHeading_Version As String = "Dranolia HTTP Ver 2024 10 A"
    Public gbl_PBXType As Integer
    Public gbl_Port As String
    Public gbl_FileName As String
    Private gblLastCollectedValue As Date
    Private gblLastCollectedValue_Routine2 As Integer
    Private gblLastCollectedValue_Routine3 As Date
    Private gblLastCollectedValue_Routine4 As Date
    Private gblLastCollectedValue_Routine5 As Integer
    Private gblLastCollectedValue_Routine7 As Date
    Private gblLastCollectedValue_Routine8 As Date
    Private gblLastCollectedValue_Routine9 As Date
    Private gblLastCollectedValue_Routine11 As Date
    Private gblLastCollectedValue_Routine12 As Integer
    Private gblLastCollectedValue_Routine15 As Date
    Private gblLastCollectedValue_Routine16 As Date
    Public Checklist_Working_R2 As New List(Of DuplicateChecking)
    Public Checklist_Working_R3 As New List(Of DuplicateChecking)
    Public Checklist_Working_R4 As New List(Of DuplicateChecking)
    Public Checklist_Working_R5 As New List(Of DuplicateChecking)
    Public Checklist_Working_R7 As New List(Of DuplicateChecking)
    Public Checklist_Working_R8 As New List(Of DuplicateChecking)
    Public Checklist_Working_R9 As New List(Of DuplicateChecking)
    Public Checklist_Working_R12 As New List(Of DuplicateChecking)
    Public Checklist_Working_R15 As New List(Of DuplicateChecking)
    Public Checklist_Working_R16 As New List(Of DuplicateChecking)
    ''' <summary>
    ''' Pairs a record with the time it was added. Save_TempData writes each one as the time to the
    ''' second, a pipe, then the record.
    ''' </summary>
    Public Class DuplicateChecking
        Public Property DateAdded As DateTime
        Public Property CompleteRec As String
    End Class
    ''' <summary>
    ''' Holds "YES" or "Heartbeat not received". The main tick ends the program on anything but "YES".
    ''' </summary>
    Private canprocess As String = "YES"
    ''' <summary>
    ''' Stays at DateTime.MinValue until an answer file passes both checks. The 188-second test
    ''' therefore fails at once if no valid answer has yet been accepted.
    ''' </summary>
    Private gbl_LastHeartBeat As DateTime

    Friend WithEvents tmrMainChat As System.Windows.Forms.Timer
    Friend WithEvents lblStatus As Label
    Friend WithEvents SettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SlowStatusToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents statLastConn As ToolStripStatusLabel
    Friend WithEvents statPBXIP As ToolStripStatusLabel
    ''' <summary>
    ''' Fires 10 ms after load and then every 5 s, as each tick sets Interval to 5000 before
    ''' re-enabling itself.
    ''' </summary>
    Friend WithEvents tmrAuthentication As System.Windows.Forms.Timer
    Friend WithEvents SuperToolStripMenuItem As ToolStripMenuItem

    ''' <summary>
    ''' Always shows the time-stamped text on the label. With mustpassthrough it also offers the
    ''' text to the companion through w_db_status.wes.
    ''' </summary>
    Private Sub UpdateStatus(ByVal Status As String, Optional mustpassthrough As Boolean = False)
        Dim Outputstring As String = ""
        Outputstring = Now.ToString("yyyy-MM-dd HH:mm:ss") & ":" & vbCrLf & Status
        lblStatus.Text = Outputstring
        If mustpassthrough Then
            ' A status file is written only after the companion has removed the previous one;
            ' until then new status lines are dropped, not queued.
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_status.wes") = False Then
                Dim tmpstring As String = ""

                tmpstring = Now.ToString("yyyy-MM-dd HH:mm:ss") & ": " & Status
                ' Line breaks become "|" and the text is cut to 251 characters, so the file holds
                ' one bounded line. For example, a 300-character status keeps its first 251
                ' characters, stamp included.
                tmpstring = tmpstring.Replace(vbCrLf, "|")
                tmpstring = Mid(tmpstring, 1, 251)
                If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_status.tmp") Then
                    My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\w_db_status.tmp")
                End If
                My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_db_status.tmp", tmpstring, False, System.Text.Encoding.ASCII)
                My.Computer.FileSystem.RenameFile(Application.StartupPath & "\w_db_status.tmp", "w_db_status.wes")
            End If
        End If
        ' Lets the label repaint while a long tick is still running. This is also where queued
        ' timer or menu events can run.
        Application.DoEvents()
        ' Slow status adds 1.5 s after every status update, so a routine that reports often slows
        ' down by that much per call.
        If SlowStatusToolStripMenuItem.Checked = True Then System.Threading.Thread.Sleep(1500)
    End Sub
    ''' <summary>
    ''' Returns True only if one of two fixed passwords is entered, ignoring case. Each one unlocks
    ''' a different menu item, and both reload the settings. Any other entry, including empty,
    ''' returns False and changes nothing.
    ''' </summary>
    Private Function GetSettingsForm(Optional mustdisplaymessage As Boolean = False) As Boolean
        Dim ResultFlag As Boolean = False
        If mustdisplaymessage Then
            MessageBox.Show("It appears that some settings are missing/need to be confirmed.", "Missing settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        frmPassword.ShowDialog()
        ' The entered text is read before Dispose, because the dialog's state is gone afterwards.
        Dim PasswordEntered As String = frmPassword.PasswordEntered
        frmPassword.Dispose()
        If PasswordEntered.ToUpper = "TIS" Or PasswordEntered.ToUpper = "!SUPPORT" Then
            If PasswordEntered.ToUpper = "TIS" Then
                SettingsToolStripMenuItem.Enabled = True
            End If

            If PasswordEntered.ToUpper = "!SUPPORT" Then
                SuperToolStripMenuItem.Visible = True
            End If

            ResultFlag = True
            ReadFilesIntoGbl()
        End If
        Return ResultFlag
    End Function

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' File > Exit and a refused heartbeat close the form. Under Mono a quit taken by another
    ''' tick's DoEvents leaves Application.Run waiting with no window, so the process ends here.
    ''' </summary>
    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        End
    End Sub

    Private Sub SlowStatusToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SlowStatusToolStripMenuItem.Click
        If SlowStatusToolStripMenuItem.Checked Then
            SlowStatusToolStripMenuItem.Checked = False
        Else
            SlowStatusToolStripMenuItem.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' The main timer is stopped while the dialog is open so no routine runs on half-edited
    ''' settings. It then restarts with the reloaded gbl_interval.
    ''' </summary>
    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        tmrMainChat.Enabled = False
        frmSettings.ShowDialog()
        frmSettings.Dispose()
        ReadFilesIntoGbl()
        tmrMainChat.Interval = gbl_interval
        tmrMainChat.Enabled = True
    End Sub

    ''' <summary>
    ''' Checks for usedebug.tis on every call, so creating or deleting that file turns logging on or
    ''' off while running. "NORMAL" entries go to DebugDataForHTTP.tis and any other reason goes to
    ''' DebugDataForHTTP_&lt;reason&gt;.tis. All paths are relative to the current directory, and
    ''' nothing is written when logging is off.
    ''' </summary>
    Private Sub WriteToDebug(ByVal TextToWrite As String, ByVal SpecialReason As String)
        If My.Computer.FileSystem.FileExists("usedebug.tis") = True Then
            gbl_UseDebug = True
            Me.Text = Me.Text.ToUpper
        End If
        If My.Computer.FileSystem.FileExists("usedebug.tis") = False Then
            gbl_UseDebug = False
            Me.Text = Me.Text.ToUpper
        End If

        If gbl_UseDebug = True And SpecialReason = "NORMAL" Then
            My.Computer.FileSystem.WriteAllText("DebugDataForHTTP.tis", Now.ToString("yyyy-MM-dd HH:mm:ss") + ": " + TextToWrite & vbCrLf, True, System.Text.Encoding.ASCII)
            Exit Sub
        End If

        If gbl_UseDebug = True And SpecialReason <> "NORMAL" Then
            My.Computer.FileSystem.WriteAllText("DebugDataForHTTP_" + SpecialReason + ".tis", Now.ToString("yyyy-MM-dd HH:mm:ss") + ": " + TextToWrite & vbCrLf, True, System.Text.Encoding.ASCII)
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when this call created the named semaphore. If the constructor throws,
    ''' semaphoreFlag stays False and the program treats itself as already running.
    ''' </summary>
    Private Function Create_Check_Semaphore() As Boolean
        Dim semaphoreFlag As Boolean
        Dim SemName As String = ""
        ' The name comes from the startup path, so copies in different folders do not block each
        ' other. For example, C:\Tools gives "CTOOLSDRANOLIAHTTP.EXE".
        SemName = Application.StartupPath & "DranoliaHttp.exe"
        SemName = SemName.Replace("\", "")
        SemName = SemName.Replace(":", "")
        SemName = SemName.ToUpper
        Try
            TheFirstSemaphore = New Semaphore(1, 1, SemName, semaphoreFlag)
        Catch ex As Exception
        End Try
        If semaphoreFlag = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The order matters: the single-instance check comes first, then settings. Missing settings
    ''' must be confirmed through the password form, or the program exits. Only then do the timers
    ''' start, with authentication at 10 ms before the first main tick at 100 ms.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SettingsToolStripMenuItem.Enabled = False
        SuperToolStripMenuItem.Visible = False
        If Create_Check_Semaphore() = True Then
            gblAlreadyRunning = False
        Else
            gblAlreadyRunning = True
        End If
        If gblAlreadyRunning Then
            ' A second copy in the same folder exits here without reading settings or starting
            ' either timer.
            Application.Exit()
        Else
            WriteToDebug("Application Started", "NORMAL")

            gbl_LastConn = Now.AddYears(-10)
            statPBXIP.Text = ""
            statLastConn.Text = "Last Data: ?????"

            ReadFilesIntoGbl()

            ' Username, password and address must all be non-empty. Otherwise the user is sent
            ' through GetSettingsForm, and a refused password exits the program.
            If gbl_Username <> "" And gbl_Password <> "" And gbl_IPAddr <> "" Then
                If My.Computer.FileSystem.FileExists("DHS_LCU.exe") Then
                    LCUPresent = True
                Else
                    LCUPresent = False
                End If

            Else
                If GetSettingsForm(True) Then
                Else
                    Application.Exit()
                    Exit Sub
                End If
            End If

            tmrAuthentication.Interval = 10
            tmrAuthentication.Enabled = True ' Start the timer (authentication)

            UpdateStatus("Application Started", True)
            tmrMainChat.Interval = 100
            tmrMainChat.Enabled = True
        End If
    End Sub
    Private Sub PasswordToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasswordToolStripMenuItem.Click
        GetSettingsForm()
    End Sub

    Private Sub SuperToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SuperToolStripMenuItem.Click
        frmSuper.ShowDialog()
    End Sub

    ''' <summary>
    ''' Writes the list to LastData.tis as "DateAdded|CompleteRec" lines, the form ReadFilesIntoGbl
    ''' reads back, through a .tmp file, and the resume point to w_db_Lastid.tis.
    ''' </summary>
    Private Sub Save_TempData(ByVal ListToSave As List(Of DuplicateChecking), ByVal LastValue As String)
        Try
            Dim tmpOut As New System.Text.StringBuilder
            For Each item As DuplicateChecking In ListToSave
                tmpOut.Append(item.DateAdded.ToString("yyyy-MM-dd HH:mm:ss") & "|" & item.CompleteRec & vbCrLf)
            Next
            My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\LastData.tmp", tmpOut.ToString, False, System.Text.Encoding.Default)
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\LastData.tis") Then
                My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\LastData.tis")
            End If
            My.Computer.FileSystem.RenameFile(Application.StartupPath & "\LastData.tmp", "LastData.tis")
            My.Computer.FileSystem.WriteAllText("w_db_Lastid.tis", LastValue, False, System.Text.Encoding.ASCII)
        Catch ex As Exception
            WriteToDebug("Save_TempData problem: " & ex.Message, "NORMAL")
        End Try
    End Sub

    ''' <summary>
    ''' Runs with its own timer off, so the DoEvents calls in routines and status updates cannot
    ''' re-enter it. The next tick is scheduled from gbl_interval only after this one finishes.
    ''' </summary>
    Private Sub tmrMainChat_Tick(sender As Object, e As EventArgs) Handles tmrMainChat.Tick
        tmrMainChat.Enabled = False
        ' Collected records are handed on only after the companion has taken the previous file.
        If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_DatabaseCDR.tis") = False And My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_DatabaseCDR.tmp") = True Then
            My.Computer.FileSystem.RenameFile(Application.StartupPath & "\w_db_DatabaseCDR.tmp", "w_db_DatabaseCDR.tis")
        End If
        If canprocess.ToUpper = "YES" Then
            Select Case gbl_PBXType
                ' Types 10, 13 and 14 each need LCUPresent. Every other type only reports that no
                ' routine exists, and the tick still counts as a connection.
                Case 10, 13, 14
                    If LCUPresent = False Then
                        UpdateStatus("Cannot run this routine on Dranolia Desktop - Contact Dranolia for more information.", True)
                    ElseIf gbl_PBXType = 10 Then
                        Routine10()
                    ElseIf gbl_PBXType = 13 Then
                        Routine13()
                    Else
                        Routine14()
                    End If
                Case Else
                    UpdateStatus("PBX type " & gbl_PBXType.ToString & " has no routine in this program", True)
            End Select
            ' Set after every authorised tick, even when no routine ran, so "Last Data" shows the
            ' last poll rather than the last record.
            gbl_LastConn = Now
            statLastConn.Text = "Last Data: " & gbl_LastConn.ToString("yyyy-MM-dd HH:mm:ss")
        Else
            UpdateStatus("Problem Authenticating: " & canprocess, True)
            ' Closing ends the process in frmMain_FormClosed (ended from inside Application.Exit,
            ' Mono waits 40 s for its finalizer thread).
            Me.Close()
            Exit Sub
        End If
        tmrMainChat.Interval = gbl_interval
        tmrMainChat.Enabled = True
    End Sub
    ''' <summary>
    ''' Each pass raises the status panel for 500 ms as a visible pulse. It offers a new heartbeat
    ''' if the last was taken, then claims and checks an answer file or, when none is waiting,
    ''' expires the heartbeat after 188 s. Every exit path re-arms the timer at 5 s.
    ''' </summary>
    Private Sub tmrAuthentication_Tick(sender As Object, e As EventArgs) Handles tmrAuthentication.Tick
        'Routine checks and accepts variables from Hudranolia
        tmrAuthentication.Enabled = False
        WriteToDebug("Authentication Start", "AUTH")
        Try
            tsDranoliaHB.BorderStyle = Border3DStyle.Bump
            Application.DoEvents()

            'Write Heart beat file to the lcu 

            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_HTTP_hb.wes") = False Then
                WriteToDebug("Auth (010) - Sending HB to LCU ", "AUTH")
                Try
                    If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_HTTP_hb.tmp") Then
                        My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\w_HTTP_hb.tmp")
                    End If

                    If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_HTTP_hb.wes") = False Then
                        My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_HTTP_hb.tmp", Now.ToString("yyyy-MM-dd HH:mm:ss"), False, System.Text.Encoding.ASCII)
                        My.Computer.FileSystem.RenameFile(Application.StartupPath & "\w_HTTP_hb.tmp", "w_HTTP_hb.wes")
                    End If
                Catch ex As Exception

                End Try
            End If


            ' The two values tested are the only ones canprocess is ever given in this form, so
            ' only the file's presence decides this branch.
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\man_HTTPtofile.tis") = True And (canprocess = "YES" Or canprocess = "Heartbeat not received") Then
                WriteToDebug("Auth (001) - Waiting access To access File", "Auth")
                Dim tmpret As String
                Try
                    If My.Computer.FileSystem.FileExists(Application.StartupPath & "\man_HTTPtofile.tmp") Then
                        My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\man_HTTPtofile.tmp")
                    End If
                    ' Renaming the answer file to .tmp claims it before reading, so the companion
                    ' cannot overwrite it mid-read. If the rename fails, the pass ends and retries
                    ' in 5 s.
                    My.Computer.FileSystem.RenameFile(Application.StartupPath & "\man_HTTPtofile.tis", "man_HTTPtofile.tmp")
                Catch ex As Exception
                    WriteToDebug("Auth Caught Ex (008) - " & ex.Message, "Auth")
                    tmrAuthentication.Interval = 5000
                    tmrAuthentication.Enabled = True
                    Exit Sub
                End Try

                Try
                    ' On a read failure tmpret is empty, which skips both checks and leaves
                    ' canprocess unchanged for this pass.
                    tmpret = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\man_HTTPtofile.tmp")
                    My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\man_HTTPtofile.tmp")
                Catch ex As Exception
                    WriteToDebug("Auth Caught Ex (007) - " & ex.Message, "Auth")
                    tmpret = ""

                End Try

                If tmpret <> "" Then
                    ' The answer is comma-separated. A line with fewer than four fields throws on
                    ' the index, and the outer Catch reschedules the pass.
                    Dim tmpArray() As String = tmpret.Split(",")
                    ' The fourth field, trimmed and ignoring case, must equal the startup folder
                    ' with a trailing backslash, so an answer meant for a copy in another folder
                    ' is rejected.
                    If tmpArray(3).TrimStart.TrimEnd.ToUpper = (Application.StartupPath & "\").ToUpper Then
                        'good to go
                        WriteToDebug("Auth (004) - Got Valid file checking second check", "Auth")
                        ' DayOfWeek runs from Sunday = 0, so the third field minus 88 must equal
                        ' that value plus one. For example, on a Wednesday DayOfWeek is 3, giving
                        ' 4, so the field must read 92.
                        If ((DateAndTime.Now.DayOfWeek) + 1) = (CInt(tmpArray(2).TrimStart.TrimEnd) - 88) Then
                            WriteToDebug("Auth (005) - Passed Second check", "Auth")
                            tsDranoliaHB.Text = "HB Received:" & Now.ToString("HH:mm:ss")
                            canprocess = "YES"
                            gbl_LastHeartBeat = Now
                        Else
                            'failed second check
                            WriteToDebug("Auth (006) - Failed Second Check", "Auth")
                            canprocess = "Heartbeat not received"
                            tsDranoliaHB.Text = "Invalid Heartbeat"

                        End If
                    Else
                        canprocess = "Heartbeat not received"
                        tsDranoliaHB.Text = "Invalid Heartbeat"
                        WriteToDebug("Auth (003) - Got An invalid File", "Auth")
                    End If
                    ' Any failure of this delete reschedules the pass at 5 s and returns before
                    ' the "Authentication Finish" log entry.
                    Try
                        My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\man_HTTPtofile.tmp")
                    Catch ex As Exception
                        tmrAuthentication.Interval = 5000
                        tmrAuthentication.Enabled = True
                        Exit Sub
                    End Try
                End If
            Else
                ' With no answer file waiting, access lapses once 188 s have passed since the last
                ' accepted answer. At 5-second passes, that is about 37 passes without a valid
                ' file.
                If gbl_LastHeartBeat.AddSeconds(188) < Now Then
                    WriteToDebug("Auth (002) - Last Heart Beat timedout", "Auth")
                    canprocess = "Heartbeat not received"
                    tsDranoliaHB.Text = "Invalid Heartbeat"

                End If
            End If
            ' Keeps the raised border visible for half a second. The timer is off during this
            ' time, but the UI thread is blocked.
            Threading.Thread.Sleep(500)
            tsDranoliaHB.BorderStyle = Border3DStyle.RaisedOuter
            Application.DoEvents()
        Catch ex As Exception
            WriteToDebug("Auth Caught Ex (001) - " & ex.Message, "Auth")
            tmrAuthentication.Interval = 5000
            tmrAuthentication.Enabled = True
        End Try
        WriteToDebug("Authentication Finish", "Auth")
        ' Reached after the normal path and after the outer Catch, so the next pass is always set
        ' 5 s away, even when the Catch already did so.
        tmrAuthentication.Interval = 5000
        tmrAuthentication.Enabled = True
    End Sub
End Class
