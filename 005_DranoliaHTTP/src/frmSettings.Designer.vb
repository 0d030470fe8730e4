<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtIpAddress = New System.Windows.Forms.TextBox()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.txtusername = New System.Windows.Forms.TextBox()
        Me.txtpassword = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.numInterval = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboPBXType = New System.Windows.Forms.ComboBox()
        Me.chkUseCert = New System.Windows.Forms.CheckBox()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtSettingsClient = New System.Windows.Forms.TextBox()
        Me.lblSettingsClient = New System.Windows.Forms.Label()
        CType(Me.numInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label1.Location = New System.Drawing.Point(23, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Ip Address"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label2.Location = New System.Drawing.Point(23, 90)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 20)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Port"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label3.Location = New System.Drawing.Point(348, 90)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 20)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Username"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label4.Location = New System.Drawing.Point(348, 130)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 20)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Password"
        '
        'txtIpAddress
        '
        Me.txtIpAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtIpAddress.Location = New System.Drawing.Point(142, 47)
        Me.txtIpAddress.Name = "txtIpAddress"
        Me.txtIpAddress.Size = New System.Drawing.Size(744, 26)
        Me.txtIpAddress.TabIndex = 4
        '
        'txtPort
        '
        Me.txtPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtPort.Location = New System.Drawing.Point(142, 87)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(171, 26)
        Me.txtPort.TabIndex = 5
        '
        'txtusername
        '
        Me.txtusername.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtusername.Location = New System.Drawing.Point(467, 87)
        Me.txtusername.Name = "txtusername"
        Me.txtusername.Size = New System.Drawing.Size(419, 26)
        Me.txtusername.TabIndex = 6
        '
        'txtpassword
        '
        Me.txtpassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtpassword.Location = New System.Drawing.Point(467, 127)
        Me.txtpassword.Name = "txtpassword"
        Me.txtpassword.Size = New System.Drawing.Size(419, 26)
        Me.txtpassword.TabIndex = 7
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.btnSave.Location = New System.Drawing.Point(275, 248)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(90, 32)
        Me.btnSave.TabIndex = 8
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.btnClear.Location = New System.Drawing.Point(446, 248)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(90, 32)
        Me.btnClear.TabIndex = 9
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label5.Location = New System.Drawing.Point(23, 130)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(83, 20)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Interval (s)"
        '
        'numInterval
        '
        Me.numInterval.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.numInterval.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.numInterval.Location = New System.Drawing.Point(142, 127)
        Me.numInterval.Maximum = New Decimal(New Integer() {601, 0, 0, 0})
        Me.numInterval.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numInterval.Name = "numInterval"
        Me.numInterval.Size = New System.Drawing.Size(62, 26)
        Me.numInterval.TabIndex = 12
        Me.numInterval.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label6.Location = New System.Drawing.Point(23, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(101, 20)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "PBX Routine"
        '
        'cboPBXType
        '
        Me.cboPBXType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPBXType.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.cboPBXType.FormattingEnabled = True
        Me.cboPBXType.Location = New System.Drawing.Point(142, 10)
        Me.cboPBXType.MaxDropDownItems = 50
        Me.cboPBXType.Name = "cboPBXType"
        Me.cboPBXType.Size = New System.Drawing.Size(744, 28)
        Me.cboPBXType.TabIndex = 14
        '
        'chkUseCert
        '
        Me.chkUseCert.AutoSize = True
        Me.chkUseCert.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.chkUseCert.Location = New System.Drawing.Point(563, 168)
        Me.chkUseCert.Name = "chkUseCert"
        Me.chkUseCert.Size = New System.Drawing.Size(133, 24)
        Me.chkUseCert.TabIndex = 15
        Me.chkUseCert.Text = "Use Certificate"
        Me.chkUseCert.UseVisualStyleBackColor = True
        '
        'txtFileName
        '
        Me.txtFileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtFileName.Location = New System.Drawing.Point(142, 169)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(319, 26)
        Me.txtFileName.TabIndex = 17
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label7.Location = New System.Drawing.Point(23, 172)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 20)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "File Name"
        '
        'txtSettingsClient
        '
        Me.txtSettingsClient.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtSettingsClient.Location = New System.Drawing.Point(142, 205)
        Me.txtSettingsClient.Name = "txtSettingsClient"
        Me.txtSettingsClient.Size = New System.Drawing.Size(319, 26)
        Me.txtSettingsClient.TabIndex = 19
        '
        'lblSettingsClient
        '
        Me.lblSettingsClient.AutoSize = True
        Me.lblSettingsClient.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.lblSettingsClient.Location = New System.Drawing.Point(23, 208)
        Me.lblSettingsClient.Name = "lblSettingsClient"
        Me.lblSettingsClient.Size = New System.Drawing.Size(70, 20)
        Me.lblSettingsClient.TabIndex = 18
        Me.lblSettingsClient.Text = "Client ID"
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(898, 295)
        Me.Controls.Add(Me.txtSettingsClient)
        Me.Controls.Add(Me.lblSettingsClient)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.chkUseCert)
        Me.Controls.Add(Me.cboPBXType)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.numInterval)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtpassword)
        Me.Controls.Add(Me.txtusername)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.txtIpAddress)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        CType(Me.numInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents txtIpAddress As TextBox
    Friend WithEvents txtPort As TextBox
    Friend WithEvents txtusername As TextBox
    Friend WithEvents txtpassword As TextBox
    Friend WithEvents btnSave As Button
    Friend WithEvents btnClear As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents numInterval As NumericUpDown
    Friend WithEvents Label6 As Label
    Friend WithEvents cboPBXType As ComboBox
    Friend WithEvents chkUseCert As CheckBox
    Friend WithEvents txtFileName As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtSettingsClient As TextBox
    Friend WithEvents lblSettingsClient As Label
End Class
