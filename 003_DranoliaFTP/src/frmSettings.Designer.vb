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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtRoutine = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtIpAddress = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtusername = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtpassword = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtExtension = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtFieldSep = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.numInterval = New System.Windows.Forms.NumericUpDown()
        Me.chksFTP = New System.Windows.Forms.CheckBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        CType(Me.numInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label6.Location = New System.Drawing.Point(23, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(101, 20)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "PBX Routine"
        '
        'txtRoutine
        '
        Me.txtRoutine.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtRoutine.Location = New System.Drawing.Point(142, 7)
        Me.txtRoutine.Name = "txtRoutine"
        Me.txtRoutine.Size = New System.Drawing.Size(62, 26)
        Me.txtRoutine.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label1.Location = New System.Drawing.Point(23, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 20)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Ip Address"
        '
        'txtIpAddress
        '
        Me.txtIpAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtIpAddress.Location = New System.Drawing.Point(142, 47)
        Me.txtIpAddress.Name = "txtIpAddress"
        Me.txtIpAddress.Size = New System.Drawing.Size(744, 26)
        Me.txtIpAddress.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label3.Location = New System.Drawing.Point(23, 90)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 20)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Username"
        '
        'txtusername
        '
        Me.txtusername.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtusername.Location = New System.Drawing.Point(142, 87)
        Me.txtusername.Name = "txtusername"
        Me.txtusername.Size = New System.Drawing.Size(300, 26)
        Me.txtusername.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label4.Location = New System.Drawing.Point(460, 90)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 20)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Password"
        '
        'txtpassword
        '
        Me.txtpassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtpassword.Location = New System.Drawing.Point(560, 87)
        Me.txtpassword.Name = "txtpassword"
        Me.txtpassword.Size = New System.Drawing.Size(326, 26)
        Me.txtpassword.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label7.Location = New System.Drawing.Point(23, 130)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(40, 20)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Path"
        '
        'txtPath
        '
        Me.txtPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtPath.Location = New System.Drawing.Point(142, 127)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(300, 26)
        Me.txtPath.TabIndex = 9
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label8.Location = New System.Drawing.Point(460, 130)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(80, 20)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "File Name"
        '
        'txtFileName
        '
        Me.txtFileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtFileName.Location = New System.Drawing.Point(560, 127)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(200, 26)
        Me.txtFileName.TabIndex = 11
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label9.Location = New System.Drawing.Point(23, 170)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(76, 20)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Extension"
        '
        'txtExtension
        '
        Me.txtExtension.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtExtension.Location = New System.Drawing.Point(142, 167)
        Me.txtExtension.Name = "txtExtension"
        Me.txtExtension.Size = New System.Drawing.Size(100, 26)
        Me.txtExtension.TabIndex = 13
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label10.Location = New System.Drawing.Point(460, 170)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(76, 20)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "Field Sep"
        '
        'txtFieldSep
        '
        Me.txtFieldSep.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtFieldSep.Location = New System.Drawing.Point(560, 167)
        Me.txtFieldSep.Name = "txtFieldSep"
        Me.txtFieldSep.Size = New System.Drawing.Size(50, 26)
        Me.txtFieldSep.TabIndex = 15
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label5.Location = New System.Drawing.Point(23, 210)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(83, 20)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Interval (s)"
        '
        'numInterval
        '
        Me.numInterval.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.numInterval.Location = New System.Drawing.Point(142, 207)
        Me.numInterval.Maximum = New Decimal(New Integer() {600, 0, 0, 0})
        Me.numInterval.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numInterval.Name = "numInterval"
        Me.numInterval.Size = New System.Drawing.Size(62, 26)
        Me.numInterval.TabIndex = 17
        '
        'chksFTP
        '
        Me.chksFTP.AutoSize = True
        Me.chksFTP.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.chksFTP.Location = New System.Drawing.Point(560, 208)
        Me.chksFTP.Name = "chksFTP"
        Me.chksFTP.Size = New System.Drawing.Size(60, 24)
        Me.chksFTP.TabIndex = 18
        Me.chksFTP.Text = "sFTP"
        Me.chksFTP.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.btnSave.Location = New System.Drawing.Point(275, 248)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(90, 32)
        Me.btnSave.TabIndex = 19
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.btnClear.Location = New System.Drawing.Point(446, 248)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(90, 32)
        Me.btnClear.TabIndex = 20
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(910, 295)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.chksFTP)
        Me.Controls.Add(Me.numInterval)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtFieldSep)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtExtension)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtpassword)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtusername)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtIpAddress)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtRoutine)
        Me.Controls.Add(Me.Label6)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        CType(Me.numInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label6 As Label
    Friend WithEvents txtRoutine As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents txtIpAddress As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtusername As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtpassword As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtPath As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents txtFileName As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents txtExtension As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents txtFieldSep As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents numInterval As NumericUpDown
    Friend WithEvents chksFTP As CheckBox
    Friend WithEvents btnSave As Button
    Friend WithEvents btnClear As Button
End Class
