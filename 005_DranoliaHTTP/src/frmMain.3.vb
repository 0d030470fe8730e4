Imports System.Text.Encoding
Imports System.Math
Imports System.Threading
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private LCUPresent As Boolean
    Public gbl_IPAddr As String
    Public gbl_interval As Int32
    Private gbl_LastConn As Date
    Private gblAlreadyRunning As Boolean
    Private TheFirstSemaphore As Semaphore

    Friend WithEvents tmrMainChat As System.Windows.Forms.Timer
    Friend WithEvents lblStatus As Label
    Friend WithEvents SettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SlowStatusToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents statLastConn As ToolStripStatusLabel
    Friend WithEvents statPBXIP As ToolStripStatusLabel
    Friend WithEvents tmrAuthentication As System.Windows.Forms.Timer
    Friend WithEvents SuperToolStripMenuItem As ToolStripMenuItem

    Private Sub UpdateStatus(ByVal Status As String, Optional mustpassthrough As Boolean = False)
        Dim Outputstring As String = ""
        Outputstring = Now.ToString("yyyy-MM-dd HH:mm:ss") & ":" & vbCrLf & Status
        lblStatus.Text = Outputstring
        If mustpassthrough Then
            ' A .wes file that still exists has not been taken by the monitor yet, so this status
            ' is dropped rather than overwriting it.
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_status.wes") = False Then
                Dim tmpstring As String = ""

                tmpstring = Now.ToString("yyyy-MM-dd HH:mm:ss") & ": " & Status
                tmpstring = tmpstring.Replace(vbCrLf, "|")
                ' The text is one line of at most 251 characters. The 21-character timestamp
                ' prefix leaves 230 for the status.
                tmpstring = Mid(tmpstring, 1, 251)
                If My.Computer.FileSystem.FileExists(Application.StartupPath & "\w_db_status.tmp") Then
                    My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\w_db_status.tmp")
                End If
                My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\w_db_status.tmp", tmpstring, False, System.Text.Encoding.ASCII)
                ' Write to the .tmp file first and rename it afterwards, so the monitor only ever
                ' sees a complete .wes file.
                My.Computer.FileSystem.RenameFile(Application.StartupPath & "\w_db_status.tmp", "w_db_status.wes")
            End If
        End If
        ' DoEvents repaints the label while the caller holds the UI thread. The optional 1.5 s
        ' pause keeps each status readable.
        Application.DoEvents()
        If SlowStatusToolStripMenuItem.Checked = True Then System.Threading.Thread.Sleep(1500)
    End Sub
    Private Function GetSettingsForm(Optional mustdisplaymessage As Boolean = False) As Boolean
        Dim ResultFlag As Boolean = False
        If mustdisplaymessage Then
            MessageBox.Show("It appears that some settings are missing/need to be confirmed.", "Missing settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        frmPassword.ShowDialog()
        Dim PasswordEntered As String = frmPassword.PasswordEntered
        ' The check ignores case. Each accepted entry unlocks a different menu item, and settings
        ' are reloaded only after a match.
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

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub SlowStatusToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If SlowStatusToolStripMenuItem.Checked Then
            SlowStatusToolStripMenuItem.Checked = False
        Else
            SlowStatusToolStripMenuItem.Checked = True
        End If
    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs)
        ' Polling stops while the dialog is open and restarts with the newly read interval.
        tmrMainChat.Enabled = False
        frmSettings.ShowDialog()
        ReadFilesIntoGbl()
        tmrMainChat.Interval = gbl_interval
        tmrMainChat.Enabled = True
    End Sub

    Private Sub WriteToDebug(ByVal TextToWrite As String, ByVal SpecialReason As String)
        ' The flag is checked again on every call, so adding or removing usedebug.tis works
        ' without a restart. The path is relative to the working directory.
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

        ' Each special reason appends to its own file.
        If gbl_UseDebug = True And SpecialReason <> "NORMAL" Then
            My.Computer.FileSystem.WriteAllText("DebugDataForHTTP_" + SpecialReason + ".tis", Now.ToString("yyyy-MM-dd HH:mm:ss") + ": " + TextToWrite & vbCrLf, True, System.Text.Encoding.ASCII)
            Exit Sub
        End If

    End Sub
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
        ' semaphoreFlag is True only if this process created the semaphore. It stays False when
        ' the name already exists or the constructor threw.
        If semaphoreFlag = True Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub frmMain_Load(sender As Object, e As EventArgs)
        SettingsToolStripMenuItem.Enabled = False
        SuperToolStripMenuItem.Visible = False
        If Create_Check_Semaphore() = True Then
            gblAlreadyRunning = False
        Else
            gblAlreadyRunning = True
        End If
        If gblAlreadyRunning Then
            Application.Exit()
        Else
            WriteToDebug("Application Started", "NORMAL")

            ' Ten years back makes the starting value older than any real connection.
            gbl_LastConn = Now.AddYears(-10)
            statPBXIP.Text = ""
            statLastConn.Text = "Last Data: ?????"

            ReadFilesIntoGbl()

            ' All three settings must be non-empty, otherwise the password prompt is shown.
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

            ' 10 ms makes authentication run right after loading finishes.
            tmrAuthentication.Interval = 10
            tmrAuthentication.Enabled = True ' Start the timer (authentication)

            UpdateStatus("Application Started", True)
            tmrMainChat.Interval = 100
            tmrMainChat.Enabled = True
        End If
    End Sub
End Class
