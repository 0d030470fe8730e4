' Lets the user view and change the connection settings and phone-system type, which are held in
' globals on frmMain, and saves them as separate small text files. Load copies the globals into
' the controls, fills the type list and selects the stored type. Selecting a type shows or hides
' the client ID field. Save writes every field to its own ASCII file and closes the form. The
' appclosed flag decides whether FormClosing asks before closing without saving.
Imports System.Text

Public Class frmSettings
    ''' <summary>
    ''' Set to True only by the Save and Clear buttons just before they close the form, so
    ''' FormClosing can tell a deliberate close from the window's own close button.
    ''' </summary>
    Dim appclosed As Boolean = False

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtIpAddress.Text = frmMain.gbl_IPAddr
        txtusername.Text = frmMain.gbl_Username
        txtpassword.Text = frmMain.gbl_Password
        txtPort.Text = frmMain.gbl_Port
        txtFileName.Text = frmMain.gbl_FileName

        ' The client ID field starts hidden; setting SelectedIndex further down raises
        ' SelectedIndexChanged, which shows it again for the types that need it.
        txtSettingsClient.Visible = False
        txtSettingsClient.Enabled = False
        lblSettingsClient.Visible = False
        lblSettingsClient.Enabled = False

        ' Only the exact text "YES" ticks the box; any other value, including "yes" or an empty
        ' value, leaves it unticked.
        If (frmMain.gbl_MustUseCertAuth = "YES") Then
            chkUseCert.Checked = True
        Else
            chkUseCert.Checked = False
        End If
        ' The stored interval is divided by 1000 and clamped to 10 to 600 seconds, e.g. 5000 gives
        ' 5 and is raised to 10, 45000 gives 45, 900000 gives 900 and is lowered to 600.
        Dim seconds As Double = frmMain.gbl_interval / 1000

        If seconds < 10 Then
            numInterval.Value = 10
        ElseIf seconds > 600 Then
            numInterval.Value = 600
        Else
            numInterval.Value = frmMain.gbl_interval / 1000
        End If

        ' Each entry pairs display text with a numeric type code; the codes run 0 to 16 and are
        ' added in that order, so an entry's list index equals its code.
        Dim itemDefault = New ItemWithValue()
        itemDefault.Display = "0 - None"
        itemDefault.Value = 0

        Dim itemOpenscape = New ItemWithValue()
        itemOpenscape.Display = "1 - Openscape"
        itemOpenscape.Value = 1

        Dim itemGrandstream = New ItemWithValue()
        itemGrandstream.Display = "2 - Grandstream"
        itemGrandstream.Value = 2

        Dim itemZycoo = New ItemWithValue()
        itemZycoo.Display = "3 - Zycoo"
        itemZycoo.Value = 3


        Dim itemFarsouth = New ItemWithValue()
        itemFarsouth.Display = "4 - Farsouth"
        itemFarsouth.Value = 4


        Dim itemGrandstream2 = New ItemWithValue()
        itemGrandstream2.Display = "5 - Grandstream (Format 2)"
        itemGrandstream2.Value = 5

        Dim itemPanasonicHTS = New ItemWithValue()
        itemPanasonicHTS.Display = "6 - Panasonic HTS"
        itemPanasonicHTS.Value = 6


        Dim itemGrandstream2020 = New ItemWithValue()
        itemGrandstream2020.Display = "7 - Grandstream 2020"
        itemGrandstream2020.Value = 7

        Dim itemPortaOne = New ItemWithValue()
        itemPortaOne.Display = "8 - PortaOne (DRANOLIA DHS Only with session_id)"
        itemPortaOne.Value = 8

        Dim itemYeaster = New ItemWithValue()
        itemYeaster.Display = "9 - Yeastar Cloud (DRANOLIA DHS Only)"
        itemYeaster.Value = 9

        Dim itemGenesys = New ItemWithValue()
        itemGenesys.Display = "10 - Genesys PureCloud (DRANOLIA DHS Only)"
        itemGenesys.Value = 10

        Dim itemMicrosoftTeamsv1 = New ItemWithValue()
        itemMicrosoftTeamsv1.Display = "11 - Microsoft Teams V1.0 Officelocation (DRANOLIA DHS Only)"
        itemMicrosoftTeamsv1.Value = 11

        Dim itemTelviva = New ItemWithValue()
        itemTelviva.Display = "12 - Telviva API (DRANOLIA DHS Only)"
        itemTelviva.Value = 12

        Dim itemVOIPNOW = New ItemWithValue()
        itemVOIPNOW.Display = "13 - VOIP NOW (DRANOLIA DHS Only)"
        itemVOIPNOW.Value = 13

        Dim itemMicrosoftTeamsv1Employeeid = New ItemWithValue()
        itemMicrosoftTeamsv1Employeeid.Display = "14 - Microsoft Teams V1.0 Employeeid (DRANOLIA DHS Only)"
        itemMicrosoftTeamsv1Employeeid.Value = 14

        Dim itemGrandstream2024LowVol = New ItemWithValue()
        itemGrandstream2024LowVol.Display = "15 - Grandstream 2024 Low Vol"
        itemGrandstream2024LowVol.Value = 15

        Dim itemGrandstreamHighVolume = New ItemWithValue()
        itemGrandstreamHighVolume.Display = "16 - Grandstream High Volume (20 000 events per hour)"
        itemGrandstreamHighVolume.Value = 16

        cboPBXType.Items.Clear()

        cboPBXType.Items.Add(itemDefault)
        cboPBXType.Items.Add(itemOpenscape)
        cboPBXType.Items.Add(itemGrandstream)
        cboPBXType.Items.Add(itemZycoo)
        cboPBXType.Items.Add(itemFarsouth)
        cboPBXType.Items.Add(itemGrandstream2)
        cboPBXType.Items.Add(itemPanasonicHTS)
        cboPBXType.Items.Add(itemGrandstream2020)
        cboPBXType.Items.Add(itemPortaOne)
        cboPBXType.Items.Add(itemYeaster)
        cboPBXType.Items.Add(itemGenesys)
        cboPBXType.Items.Add(itemMicrosoftTeamsv1)
        cboPBXType.Items.Add(itemTelviva)
        cboPBXType.Items.Add(itemVOIPNOW)
        cboPBXType.Items.Add(itemMicrosoftTeamsv1Employeeid)
        cboPBXType.Items.Add(itemGrandstream2024LowVol)
        cboPBXType.Items.Add(itemGrandstreamHighVolume)
        ' Because index equals code, codes 1 to 16 select the matching entry; 0, negatives and
        ' anything above 16 fall back to index 0, the None entry.
        Select Case frmMain.gbl_PBXType
            Case 1
                cboPBXType.SelectedIndex = 1
            Case 2
                cboPBXType.SelectedIndex = 2
            Case 3
                cboPBXType.SelectedIndex = 3
            Case 4
                cboPBXType.SelectedIndex = 4
            Case 5
                cboPBXType.SelectedIndex = 5
            Case 6
                cboPBXType.SelectedIndex = 6
            Case 7
                cboPBXType.SelectedIndex = 7
            Case 8
                cboPBXType.SelectedIndex = 8
            Case 9
                cboPBXType.SelectedIndex = 9
            Case 10
                cboPBXType.SelectedIndex = 10
            Case 11
                cboPBXType.SelectedIndex = 11
            Case 12
                cboPBXType.SelectedIndex = 12
            Case 13
                cboPBXType.SelectedIndex = 13
            Case 14
                cboPBXType.SelectedIndex = 14
            Case 15
                cboPBXType.SelectedIndex = 15
            Case 16
                cboPBXType.SelectedIndex = 16
            Case Else
                cboPBXType.SelectedIndex = 0
        End Select
        ' Reset after loading so that closing the form without pressing Save or Clear triggers the
        ' unsaved-changes prompt.
        appclosed = False

    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Each setting overwrites its own file in the current working directory (append is False).
        ' The type code is read late-bound through the selected ItemWithValue's value member; Load
        ' always selects an entry, so SelectedItem is set here.
        My.Computer.FileSystem.WriteAllText("PBX_Type.txt", (cboPBXType.SelectedItem.value.ToString), False, Encoding.ASCII)
        ' Stores the interval as seconds (e.g. 45), while Load divides the global value by 1000
        ' before showing it.
        My.Computer.FileSystem.WriteAllText("PBX_Interval.txt", numInterval.Value.ToString, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_Username.txt", txtusername.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_Password.txt", txtpassword.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_Port.txt", txtPort.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_IPAddr.txt", txtIpAddress.Text.Trim, False, Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText("PBX_FileName.txt", txtFileName.Text.Trim, False, Encoding.ASCII)
        ' The client ID is written whether or not its field is currently shown.
        My.Computer.FileSystem.WriteAllText("PBX_ClientID.txt", txtSettingsClient.Text.Trim, False, Encoding.ASCII)

        ' Written as "YES" or "NO", the same text Load compares against.
        If (chkUseCert.Checked = True) Then
            My.Computer.FileSystem.WriteAllText("PBX_UseCert.txt", "YES", False, Encoding.ASCII)
        Else
            My.Computer.FileSystem.WriteAllText("PBX_UseCert.txt", "NO", False, Encoding.ASCII)
        End If

        ' Set before Close so FormClosing skips the prompt.
        appclosed = True
        Me.Close()
    End Sub


    ''' <summary>
    ''' Closes without writing any file and without the prompt, so edits made on the form are
    ''' dropped.
    ''' </summary>
    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        appclosed = True
        Me.Close()
    End Sub

    Private Sub frmSettings_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Runs only for closes not started by Save or Clear. Answering No cancels the close; Yes
        ' lets the form close without writing anything.
        If appclosed = False Then
            If MessageBox.Show("You have not saved your settings. " & Chr(13) & Chr(10) & "Are you sure you want to exit without saving?", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Indices 11, 13 and 14 match type codes 11, 13 and 14 because list order follows the codes;
    ''' these are the types that show a client ID field.
    ''' </summary>
    Private Sub cboPBXType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPBXType.SelectedIndexChanged
        'textbox for PBX types with clientID settings 
        'if its one of the ones that need a clientID then show it if not hide it


        If cboPBXType.SelectedIndex = 11 Or cboPBXType.SelectedIndex = 13 Or cboPBXType.SelectedIndex = 14 Then
            txtSettingsClient.Visible = True
            txtSettingsClient.Enabled = True
            lblSettingsClient.Visible = True
            lblSettingsClient.Enabled = True

            ' Each time one of these types is selected, the field is refilled from the saved file,
            ' replacing any text typed earlier. Trim applies to the file name, so the contents are
            ' used exactly as read; Save trims them when writing.
            If My.Computer.FileSystem.FileExists("PBX_ClientID.txt") = True Then
                txtSettingsClient.Text = (My.Computer.FileSystem.ReadAllText("PBX_ClientID.txt".Trim))
            End If

        Else
            ' Hiding and disabling the field keeps its text, which Save still writes.
            txtSettingsClient.Visible = False
            txtSettingsClient.Enabled = False
            lblSettingsClient.Visible = False
            lblSettingsClient.Enabled = False

        End If
    End Sub
End Class
