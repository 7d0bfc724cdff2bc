<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PasswordInputDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbInput = New Resco.Controls.CommonControls.TouchTextBox
        Me.btnOk = New Resco.Controls.OutlookControls.ImageButton
        Me.btnCancel = New Resco.Controls.OutlookControls.ImageButton
        Me.lbStatus = New System.Windows.Forms.Label
        Me.TTPassword = New Resco.Controls.OutlookControls.ToolTip
        CType(Me.btnOk, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbInput
        '
        Me.tbInput.Location = New System.Drawing.Point(12, 44)
        Me.tbInput.Name = "tbInput"
        Me.tbInput.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbInput.Size = New System.Drawing.Size(234, 40)
        Me.tbInput.TabIndex = 1
        '
        'btnOk
        '
        Me.btnOk.BorderCornerSize = 5
        Me.btnOk.BorderStyle = CType(3, Resco.Controls.RescoBorderStyle)
        Me.btnOk.ButtonStyle = CType(2, Resco.Controls.OutlookControls.ImageButton.ButtonType)
        Me.btnOk.Font = New System.Drawing.Font("Arial", 16.0!, System.Drawing.FontStyle.Regular)
        Me.btnOk.Location = New System.Drawing.Point(261, 16)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(119, 53)
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.BorderCornerSize = 5
        Me.btnCancel.BorderStyle = CType(3, Resco.Controls.RescoBorderStyle)
        Me.btnCancel.ButtonStyle = CType(2, Resco.Controls.OutlookControls.ImageButton.ButtonType)
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 16.0!, System.Drawing.FontStyle.Regular)
        Me.btnCancel.Location = New System.Drawing.Point(261, 77)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(119, 53)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'lbStatus
        '
        Me.lbStatus.BackColor = System.Drawing.Color.Silver
        Me.lbStatus.Location = New System.Drawing.Point(12, 94)
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Size = New System.Drawing.Size(234, 35)
        '
        'TTPassword
        '
        Me.TTPassword.BackColor = System.Drawing.Color.Silver
        Me.TTPassword.Font = New System.Drawing.Font("Arial", 16.0!, System.Drawing.FontStyle.Regular)
        Me.TTPassword.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.TTPassword.GradientBackColor = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, CType(0, Resco.Controls.OutlookControls.FillDirection))
        Me.TTPassword.Location = New System.Drawing.Point(3, 3)
        Me.TTPassword.Name = "TTPassword"
        Me.TTPassword.ShowTitle = True
        Me.TTPassword.Size = New System.Drawing.Size(252, 137)
        Me.TTPassword.TabIndex = 19
        Me.TTPassword.TitleBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.TTPassword.TitleFont = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold)
        Me.TTPassword.TitleForeColor = System.Drawing.Color.White
        Me.TTPassword.TitleHeight = 30
        Me.TTPassword.TitleText = "Enter Password"
        '
        'PasswordInputDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ClientSize = New System.Drawing.Size(381, 145)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbStatus)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.tbInput)
        Me.Controls.Add(Me.TTPassword)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PasswordInputDialog"
        Me.TopMost = True
        CType(Me.btnOk, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbInput As Resco.Controls.CommonControls.TouchTextBox
    Friend WithEvents btnOk As Resco.Controls.OutlookControls.ImageButton
    Friend WithEvents btnCancel As Resco.Controls.OutlookControls.ImageButton
    Friend WithEvents lbStatus As System.Windows.Forms.Label
    Friend WithEvents TTPassword As Resco.Controls.OutlookControls.ToolTip
End Class
