Imports System.Text

Public Class frmSettings
    ''' <summary>
    ''' Only Save and Clear set this to True, so closing any other way goes through the
    ''' unsaved-settings prompt in FormClosing.
    ''' </summary>
    Dim appclosed As Boolean = False

    ''' <summary>
    ''' Fills every control from frmMain's current globals each time the form loads, and re-arms the
    ''' unsaved-settings prompt by resetting appclosed.
    ''' </summary>
    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtIpAddress.Text = frmMain.gbl_IPAddr
        txtusername.Text = frmMain.gbl_UserName
        txtpassword.Text = frmMain.gbl_Password
        txtPath.Text = frmMain.gbl_Path
        txtFileName.Text = frmMain.gbl_FileName
        txtExtension.Text = frmMain.gbl_FileExtension
        txtFieldSep.Text = frmMain.gbl_FieldSepChar
        txtRoutine.Text = frmMain.gbl_RoutineNum
        chksFTP.Checked = frmMain.gbl_sFTP
        ' gbl_interval is in milliseconds and the control shows seconds, clamped to its range.
        numInterval.Value = Math.Min(Math.Max(frmMain.gbl_interval / 1000, numInterval.Minimum), numInterval.Maximum)
        appclosed = False
    End Sub

    ''' <summary>
    ''' Each setting goes to its own file by relative path, so it lands in the working directory,
    ''' replacing the old content with the trimmed text in ASCII. The globals on frmMain are not
    ''' updated here.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        My.Computer.FileSystem.WriteAllText("PBX_IPAddr.txt", txtIpAddress.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_Username.txt", txtusername.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_Password.txt", txtpassword.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_Path.txt", txtPath.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_FileName.txt", txtFileName.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_Extension.txt", txtExtension.Text.Trim, False, Encoding.ASCII)
        ' Written in seconds, as shown on the control, not in the milliseconds held by
        ' gbl_interval; for example 30000 ms loads as 30 and is saved as 30.
        My.Computer.FileSystem.WriteAllText("PBX_Interval.txt", numInterval.Value.ToString, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_FieldSep.txt", txtFieldSep.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_RoutineNum.txt", txtRoutine.Text.Trim, False, Encoding.ASCII)
        ' The checkbox is stored as the text YES or NO rather than as a Boolean.
        If (chksFTP.Checked = True) Then
            My.Computer.FileSystem.WriteAllText("PBX_sFTP.txt", "YES", False, Encoding.ASCII)
        Else
            My.Computer.FileSystem.WriteAllText("PBX_sFTP.txt", "NO", False, Encoding.ASCII)
        End If
        ' Set before Close so FormClosing lets the form shut without asking.
        appclosed = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clear closes the form without writing anything and without the unsaved-settings prompt.
    ''' </summary>
    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        appclosed = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Answering No cancels the close and keeps the unsaved edits on screen; Yes closes without
    ''' writing any file.
    ''' </summary>
    Private Sub frmSettings_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If appclosed = False Then
            ' Chr(13) & Chr(10) puts the question on a second line.
            If MessageBox.Show("You have not saved your settings. " & Chr(13) & Chr(10) & "Are you sure you want to exit without saving?", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub
End Class
