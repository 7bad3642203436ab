<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
	Inherits System.Windows.Forms.Form

	Private Sub InitializeComponent()
		Me.txtServer = New System.Windows.Forms.TextBox
		Me.txtDB = New System.Windows.Forms.TextBox
		Me.txtUser = New System.Windows.Forms.TextBox
		Me.txtPass = New System.Windows.Forms.TextBox
		Me.txtSrvPort = New System.Windows.Forms.TextBox
		Me.btnSave = New System.Windows.Forms.Button
		Me.SuspendLayout()
		Dim boxes() As System.Windows.Forms.TextBox = {Me.txtServer, Me.txtDB, Me.txtUser, Me.txtPass, Me.txtSrvPort}
		Dim names() As String = {"Server", "DB", "User", "Pass", "SrvPort"}
		For i As Integer = 0 To boxes.Length - 1
			Dim label As New System.Windows.Forms.Label
			label.Location = New System.Drawing.Point(12, 15 + i * 26)
			label.Size = New System.Drawing.Size(60, 20)
			label.Text = names(i)
			boxes(i).Location = New System.Drawing.Point(78, 12 + i * 26)
			boxes(i).Size = New System.Drawing.Size(180, 20)
			boxes(i).TabIndex = i
			Me.Controls.Add(label)
			Me.Controls.Add(boxes(i))
		Next
		Me.txtPass.UseSystemPasswordChar = True
		'
		'btnSave
		'
		Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnSave.Location = New System.Drawing.Point(183, 144)
		Me.btnSave.Size = New System.Drawing.Size(75, 23)
		Me.btnSave.TabIndex = 5
		Me.btnSave.Text = "Save"
		'
		'Settings
		'
		Me.ClientSize = New System.Drawing.Size(270, 179)
		Me.Controls.Add(Me.btnSave)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.TopMost = True
		Me.Text = "Settings"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
	Friend WithEvents txtServer As System.Windows.Forms.TextBox
	Friend WithEvents txtDB As System.Windows.Forms.TextBox
	Friend WithEvents txtUser As System.Windows.Forms.TextBox
	Friend WithEvents txtPass As System.Windows.Forms.TextBox
	Friend WithEvents txtSrvPort As System.Windows.Forms.TextBox
	Friend WithEvents btnSave As System.Windows.Forms.Button

End Class
