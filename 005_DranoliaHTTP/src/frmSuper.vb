' Keeps a set of on/off options as empty marker files in the process's current directory, where a
' file's presence means the option is on. On load the form checks which files exist and ticks the
' matching check boxes and radio buttons. Each change handler then creates the file when its
' control is checked and deletes it when unchecked, so the disk is updated at once with no save
' step. The radio buttons choose one protocol file out of four. Setting Checked during load raises
' these same handlers, which call File.Create on files that already exist.
Imports System.IO

Public Class frmSuper
    Dim iniLoad1 As Int32 = 0
    Dim iniLoad2 As Int32 = 0
    Private Sub frmSuper_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The paths are relative, so they resolve against the current working directory rather
        ' than a fixed folder. A control whose file is missing keeps its designer default.
        If File.Exists("w_db_specify.tis") = True Then chkBoxSuper1.Checked = True
        If File.Exists("NoRecSize.tis") = True Then chkBoxSuper2.Checked = True
        If File.Exists("extendedprop.tis") = True Then chkBoxSuper3.Checked = True
        If File.Exists("CustomerID.txt") = True Then chkBoxSuper4.Checked = True
        If File.Exists("usedebug.tis") = True Then chkBoxSuper5.Checked = True
        If File.Exists("ExtTimeout.tis") = True Then chkBoxSuper6.Checked = True
        If File.Exists("MULTI_TENANT.txt") = True Then chkBoxSuper7.Checked = True
        ' The protocol chosen before is shown, so choosing another deletes its file.
        If File.Exists("HTTP_TLS.txt") = True Then radSuper1.Checked = True
        If File.Exists("HTTP_TLS11.txt") = True Then radSuper2.Checked = True
        If File.Exists("HTTP_TLS12.txt") = True Then radSuper3.Checked = True
        If File.Exists("HTTP_SSL3.txt") = True Then radSuper4.Checked = True

    End Sub

    Private Sub chkBoxSuper1_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxSuper1.CheckedChanged
        ' File.Create returns an open stream. Close releases the handle at once, so later Exists
        ' or Delete calls on the file are not blocked by it.
        If chkBoxSuper1.Checked = True Then File.Create("w_db_specify.tis").Close()
        If chkBoxSuper1.Checked = False Then
            ' The Exists check means nothing is deleted when the file is already absent.
            If File.Exists("w_db_specify.tis") Then
                File.Delete("w_db_specify.tis")
            End If
        End If
    End Sub

    Private Sub chkBoxSuper2_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxSuper2.CheckedChanged
        If chkBoxSuper2.Checked = True Then File.Create("NoRecSize.tis").Close()
        If chkBoxSuper2.Checked = False Then
            If File.Exists("NoRecSize.tis") Then
                File.Delete("NoRecSize.tis")
            End If
        End If

    End Sub

    Private Sub chkBoxSuper3_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxSuper3.CheckedChanged
        If chkBoxSuper3.Checked = True Then File.Create("extendedprop.tis").Close()
        If chkBoxSuper3.Checked = False Then
            If File.Exists("extendedprop.tis") = True Then File.Delete("extendedprop.tis")
        End If
    End Sub

    Private Sub chkBoxSuper4_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxSuper4.CheckedChanged
        ' Only the presence of this file is set here, and File.Create leaves it empty. The pattern
        ' is the same as for the other boxes.
        If chkBoxSuper4.Checked = True Then File.Create("CustomerID.txt").Close()
        If chkBoxSuper4.Checked = False Then
            If File.Exists("CustomerID.txt") = True Then File.Delete("CustomerID.txt")
        End If

    End Sub

    Private Sub chkBoxSuper5_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxSuper5.CheckedChanged
        If chkBoxSuper5.Checked = True Then File.Create("usedebug.tis").Close()
        If chkBoxSuper5.Checked = False Then
            If File.Exists("usedebug.tis") = True Then File.Delete("usedebug.tis")
        End If
        iniLoad2 += 1

    End Sub

    Private Sub chkBoxSuper6_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxSuper6.CheckedChanged
        If chkBoxSuper6.Checked = True Then File.Create("ExtTimeout.tis").Close()
        If chkBoxSuper6.Checked = False Then
            If File.Exists("ExtTimeout.tis") = True Then File.Delete("ExtTimeout.tis")
        End If
    End Sub


    Private Sub chkBoxSuper7_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxSuper7.CheckedChanged
        If chkBoxSuper7.Checked = True Then File.Create("MULTI_TENANT.txt").Close()
        If chkBoxSuper7.Checked = False Then
            If File.Exists("MULTI_TENANT.txt") = True Then File.Delete("MULTI_TENANT.txt")
        End If

    End Sub

    Private Sub btnSuper2_Click(sender As Object, e As EventArgs) Handles btnSuper2.Click
        ' Every option was already written to disk as it changed, so closing the form discards
        ' nothing.
        Me.Close()
    End Sub

    Private Sub chkBoxSuper8_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxSuper8.CheckedChanged
        ' This box has no marker file and is not set in Load, so grpSuper1 starts in its designer
        ' state each time the form opens.
        If chkBoxSuper8.Checked = True Then grpSuper1.Enabled = True
        If chkBoxSuper8.Checked = False Then grpSuper1.Enabled = False

    End Sub

    Private Sub radSuper1_CheckedChanged(sender As Object, e As EventArgs) Handles radSuper1.CheckedChanged
        ' When another radio button in the same group is chosen, this one's Checked turns False
        ' and the next line deletes its file. File.Delete does nothing when the file is already
        ' gone, so these handlers need no Exists check.
        If radSuper1.Checked = True Then File.Create("HTTP_TLS.txt").Close()
        If radSuper1.Checked = False Then File.Delete("HTTP_TLS.txt")

    End Sub

    Private Sub radSuper2_CheckedChanged(sender As Object, e As EventArgs) Handles radSuper2.CheckedChanged
        If radSuper2.Checked = True Then File.Create("HTTP_TLS11.txt").Close()
        If radSuper2.Checked = False Then File.Delete("HTTP_TLS11.txt")

    End Sub

    Private Sub radSuper3_CheckedChanged(sender As Object, e As EventArgs) Handles radSuper3.CheckedChanged
        If radSuper3.Checked = True Then File.Create("HTTP_TLS12.txt").Close()
        If radSuper3.Checked = False Then File.Delete("HTTP_TLS12.txt")

    End Sub

    Private Sub radSuper4_CheckedChanged(sender As Object, e As EventArgs) Handles radSuper4.CheckedChanged
        ' This is the same create-or-delete pattern for the fourth protocol file. Loading with
        ' more than one protocol file present leaves only the last one checked, and the others are
        ' deleted.
        If radSuper4.Checked = True Then File.Create("HTTP_SSL3.txt").Close()
        If radSuper4.Checked = False Then File.Delete("HTTP_SSL3.txt")
    End Sub
End Class
