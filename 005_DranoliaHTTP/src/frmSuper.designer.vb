<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSuper
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnSuper2 = New System.Windows.Forms.Button()
        Me.chkBoxSuper1 = New System.Windows.Forms.CheckBox()
        Me.chkBoxSuper2 = New System.Windows.Forms.CheckBox()
        Me.chkBoxSuper3 = New System.Windows.Forms.CheckBox()
        Me.chkBoxSuper4 = New System.Windows.Forms.CheckBox()
        Me.chkBoxSuper5 = New System.Windows.Forms.CheckBox()
        Me.lblSuper = New System.Windows.Forms.Label()
        Me.chkBoxSuper6 = New System.Windows.Forms.CheckBox()
        Me.chkBoxSuper7 = New System.Windows.Forms.CheckBox()
        Me.chkBoxSuper8 = New System.Windows.Forms.CheckBox()
        Me.grpSuper1 = New System.Windows.Forms.GroupBox()
        Me.radSuper4 = New System.Windows.Forms.RadioButton()
        Me.radSuper3 = New System.Windows.Forms.RadioButton()
        Me.radSuper2 = New System.Windows.Forms.RadioButton()
        Me.radSuper1 = New System.Windows.Forms.RadioButton()
        Me.grpSuper1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSuper2
        '
        Me.btnSuper2.Location = New System.Drawing.Point(92, 246)
        Me.btnSuper2.Name = "btnSuper2"
        Me.btnSuper2.Size = New System.Drawing.Size(75, 23)
        Me.btnSuper2.TabIndex = 0
        Me.btnSuper2.Text = "Close"
        Me.btnSuper2.UseVisualStyleBackColor = True
        '
        'chkBoxSuper1
        '
        Me.chkBoxSuper1.AutoSize = True
        Me.chkBoxSuper1.Location = New System.Drawing.Point(12, 74)
        Me.chkBoxSuper1.Name = "chkBoxSuper1"
        Me.chkBoxSuper1.Size = New System.Drawing.Size(61, 17)
        Me.chkBoxSuper1.TabIndex = 2
        Me.chkBoxSuper1.Text = "Specify"
        Me.chkBoxSuper1.UseVisualStyleBackColor = True
        '
        'chkBoxSuper2
        '
        Me.chkBoxSuper2.AutoSize = True
        Me.chkBoxSuper2.Location = New System.Drawing.Point(12, 97)
        Me.chkBoxSuper2.Name = "chkBoxSuper2"
        Me.chkBoxSuper2.Size = New System.Drawing.Size(63, 17)
        Me.chkBoxSuper2.TabIndex = 3
        Me.chkBoxSuper2.Text = "No Rec"
        Me.chkBoxSuper2.UseVisualStyleBackColor = True
        '
        'chkBoxSuper3
        '
        Me.chkBoxSuper3.AutoSize = True
        Me.chkBoxSuper3.Location = New System.Drawing.Point(12, 119)
        Me.chkBoxSuper3.Name = "chkBoxSuper3"
        Me.chkBoxSuper3.Size = New System.Drawing.Size(66, 17)
        Me.chkBoxSuper3.TabIndex = 4
        Me.chkBoxSuper3.Text = "Ext Prop"
        Me.chkBoxSuper3.UseVisualStyleBackColor = True
        '
        'chkBoxSuper4
        '
        Me.chkBoxSuper4.AutoSize = True
        Me.chkBoxSuper4.Location = New System.Drawing.Point(138, 96)
        Me.chkBoxSuper4.Name = "chkBoxSuper4"
        Me.chkBoxSuper4.Size = New System.Drawing.Size(84, 17)
        Me.chkBoxSuper4.TabIndex = 5
        Me.chkBoxSuper4.Text = "Customer ID"
        Me.chkBoxSuper4.UseVisualStyleBackColor = True
        '
        'chkBoxSuper5
        '
        Me.chkBoxSuper5.AutoSize = True
        Me.chkBoxSuper5.Location = New System.Drawing.Point(138, 119)
        Me.chkBoxSuper5.Name = "chkBoxSuper5"
        Me.chkBoxSuper5.Size = New System.Drawing.Size(58, 17)
        Me.chkBoxSuper5.TabIndex = 6
        Me.chkBoxSuper5.Text = "Debug"
        Me.chkBoxSuper5.UseVisualStyleBackColor = True
        '
        'lblSuper
        '
        Me.lblSuper.AutoSize = True
        Me.lblSuper.Location = New System.Drawing.Point(54, 25)
        Me.lblSuper.Name = "lblSuper"
        Me.lblSuper.Size = New System.Drawing.Size(144, 13)
        Me.lblSuper.TabIndex = 7
        Me.lblSuper.Text = "Select the files that you need"
        '
        'chkBoxSuper6
        '
        Me.chkBoxSuper6.AutoSize = True
        Me.chkBoxSuper6.Location = New System.Drawing.Point(138, 142)
        Me.chkBoxSuper6.Name = "chkBoxSuper6"
        Me.chkBoxSuper6.Size = New System.Drawing.Size(82, 17)
        Me.chkBoxSuper6.TabIndex = 8
        Me.chkBoxSuper6.Text = "Ext Timeout"
        Me.chkBoxSuper6.UseVisualStyleBackColor = True
        '
        'chkBoxSuper7
        '
        Me.chkBoxSuper7.AutoSize = True
        Me.chkBoxSuper7.Location = New System.Drawing.Point(136, 73)
        Me.chkBoxSuper7.Name = "chkBoxSuper7"
        Me.chkBoxSuper7.Size = New System.Drawing.Size(85, 17)
        Me.chkBoxSuper7.TabIndex = 9
        Me.chkBoxSuper7.Text = "Multi Tenant"
        Me.chkBoxSuper7.UseVisualStyleBackColor = True
        '
        'chkBoxSuper8
        '
        Me.chkBoxSuper8.AutoSize = True
        Me.chkBoxSuper8.Location = New System.Drawing.Point(13, 142)
        Me.chkBoxSuper8.Name = "chkBoxSuper8"
        Me.chkBoxSuper8.Size = New System.Drawing.Size(46, 17)
        Me.chkBoxSuper8.TabIndex = 10
        Me.chkBoxSuper8.Text = "TLS"
        Me.chkBoxSuper8.UseVisualStyleBackColor = True
        '
        'grpSuper1
        '
        Me.grpSuper1.Controls.Add(Me.radSuper4)
        Me.grpSuper1.Controls.Add(Me.radSuper3)
        Me.grpSuper1.Controls.Add(Me.radSuper2)
        Me.grpSuper1.Controls.Add(Me.radSuper1)
        Me.grpSuper1.Enabled = False
        Me.grpSuper1.Location = New System.Drawing.Point(13, 165)
        Me.grpSuper1.Name = "grpSuper1"
        Me.grpSuper1.Size = New System.Drawing.Size(211, 63)
        Me.grpSuper1.TabIndex = 11
        Me.grpSuper1.TabStop = False
        '
        'radSuper4
        '
        Me.radSuper4.AutoSize = True
        Me.radSuper4.Location = New System.Drawing.Point(115, 40)
        Me.radSuper4.Name = "radSuper4"
        Me.radSuper4.Size = New System.Drawing.Size(51, 17)
        Me.radSuper4.TabIndex = 3
        Me.radSuper4.TabStop = True
        Me.radSuper4.Text = "SSL3"
        Me.radSuper4.UseVisualStyleBackColor = True
        '
        'radSuper3
        '
        Me.radSuper3.AutoSize = True
        Me.radSuper3.Location = New System.Drawing.Point(2, 40)
        Me.radSuper3.Name = "radSuper3"
        Me.radSuper3.Size = New System.Drawing.Size(60, 17)
        Me.radSuper3.TabIndex = 2
        Me.radSuper3.TabStop = True
        Me.radSuper3.Text = "TLS1.2"
        Me.radSuper3.UseVisualStyleBackColor = True
        '
        'radSuper2
        '
        Me.radSuper2.AutoSize = True
        Me.radSuper2.Location = New System.Drawing.Point(115, 10)
        Me.radSuper2.Name = "radSuper2"
        Me.radSuper2.Size = New System.Drawing.Size(60, 17)
        Me.radSuper2.TabIndex = 1
        Me.radSuper2.TabStop = True
        Me.radSuper2.Text = "TLS1.1"
        Me.radSuper2.UseVisualStyleBackColor = True
        '
        'radSuper1
        '
        Me.radSuper1.AutoSize = True
        Me.radSuper1.Location = New System.Drawing.Point(2, 10)
        Me.radSuper1.Name = "radSuper1"
        Me.radSuper1.Size = New System.Drawing.Size(45, 17)
        Me.radSuper1.TabIndex = 0
        Me.radSuper1.TabStop = True
        Me.radSuper1.Text = "TLS"
        Me.radSuper1.UseVisualStyleBackColor = True
        '
        'frmSuper
        '
        Me.ClientSize = New System.Drawing.Size(271, 281)
        Me.Controls.Add(Me.grpSuper1)
        Me.Controls.Add(Me.chkBoxSuper8)
        Me.Controls.Add(Me.chkBoxSuper7)
        Me.Controls.Add(Me.chkBoxSuper6)
        Me.Controls.Add(Me.lblSuper)
        Me.Controls.Add(Me.chkBoxSuper5)
        Me.Controls.Add(Me.chkBoxSuper4)
        Me.Controls.Add(Me.chkBoxSuper3)
        Me.Controls.Add(Me.chkBoxSuper2)
        Me.Controls.Add(Me.chkBoxSuper1)
        Me.Controls.Add(Me.btnSuper2)
        Me.Name = "frmSuper"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.grpSuper1.ResumeLayout(False)
        Me.grpSuper1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblCopyrights As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents lblBuffer As Label
    Friend WithEvents lstBuffer As ListBox
    Friend WithEvents btnSuper2 As Button
    Friend WithEvents chkBoxSuper1 As CheckBox
    Friend WithEvents chkBoxSuper2 As CheckBox
    Friend WithEvents chkBoxSuper3 As CheckBox
    Friend WithEvents chkBoxSuper4 As CheckBox
    Friend WithEvents chkBoxSuper5 As CheckBox
    Friend WithEvents lblSuper As Label
    Friend WithEvents chkBoxSuper6 As CheckBox
    Friend WithEvents chkBoxSuper7 As CheckBox
    Friend WithEvents chkBoxSuper8 As CheckBox
    Friend WithEvents grpSuper1 As GroupBox
    Friend WithEvents radSuper4 As RadioButton
    Friend WithEvents radSuper3 As RadioButton
    Friend WithEvents radSuper2 As RadioButton
    Friend WithEvents radSuper1 As RadioButton
End Class
