' Lets the user edit the address, port and routine number that frmMain holds, and on Save writes
' each trimmed value to its own text file. Closing by any route other than Save or Clear asks for
' confirmation, and answering No keeps the form open.
Imports System.Text

Public Class frmSettings
    ''' <summary>
    ''' Only Save and Clear set this to True, so closing any other way goes through the
    ''' unsaved-settings prompt in FormClosing.
    ''' </summary>
    Dim appclosed As Boolean = False

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtIpAddress.Text = frmMain.gbl_IPAddressFromFile
        txtPort.Text = frmMain.gbl_Port
        txtRoutine.Text = frmMain.gbl_RoutineNumber
        appclosed = False
    End Sub

    ''' <summary>
    ''' The three file names are relative paths, so they resolve against the current working
    ''' directory. Each file is overwritten, not appended, as ASCII.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        My.Computer.FileSystem.WriteAllText("PBX_IPAddr.txt", txtIpAddress.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_Port.txt", txtPort.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_Routine.txt", txtRoutine.Text.Trim, False, Encoding.ASCII)
        appclosed = True
        Me.Close()
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        appclosed = True
        Me.Close()
    End Sub

    Private Sub frmSettings_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If appclosed = False Then
            ' Chr(13) & Chr(10) puts the question on a second line. Only No cancels the close; Yes
            ' lets the form close without writing anything.
            If MessageBox.Show("You have not saved your settings. " & Chr(13) & Chr(10) & "Are you sure you want to exit without saving?", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub
End Class
