<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginServer
	Inherits System.Windows.Forms.Form

	'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.msgLog = New System.Windows.Forms.RichTextBox
		Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
		Me.ConnectedLabel = New System.Windows.Forms.ToolStripStatusLabel
		Me.Panel1 = New System.Windows.Forms.Panel
		Me.Button1 = New System.Windows.Forms.Button
		Me.Button2 = New System.Windows.Forms.Button
		Me.TextBox1 = New System.Windows.Forms.TextBox
		Me.Button3 = New System.Windows.Forms.Button
		Me.StatusStrip1.SuspendLayout()
		Me.SuspendLayout()
		'
		'msgLog
		'
		Me.msgLog.Dock = System.Windows.Forms.DockStyle.Top
		Me.msgLog.Location = New System.Drawing.Point(0, 0)
		Me.msgLog.Name = "msgLog"
		Me.msgLog.ReadOnly = True
		Me.msgLog.Size = New System.Drawing.Size(737, 226)
		Me.msgLog.TabIndex = 0
		Me.msgLog.Text = ""
		'
		'StatusStrip1
		'
		Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectedLabel})
		Me.StatusStrip1.Location = New System.Drawing.Point(0, 251)
		Me.StatusStrip1.Name = "StatusStrip1"
		Me.StatusStrip1.Size = New System.Drawing.Size(737, 22)
		Me.StatusStrip1.SizingGrip = False
		Me.StatusStrip1.TabIndex = 1
		Me.StatusStrip1.Text = "StatusStrip1"
		'
		'ConnectedLabel
		'
		Me.ConnectedLabel.Name = "ConnectedLabel"
		Me.ConnectedLabel.Size = New System.Drawing.Size(93, 17)
		Me.ConnectedLabel.Text = "ConnectedLabel"
		'
		'Panel1
		'
		Me.Panel1.BackgroundImage = Global.LoginServer.My.Resources.Resources.settingsico
		Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.Panel1.Location = New System.Drawing.Point(713, 227)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(23, 23)
		Me.Panel1.TabIndex = 2
		'
		'Button1
		'
		Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Button1.Location = New System.Drawing.Point(551, 227)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(75, 23)
		Me.Button1.TabIndex = 0
		Me.Button1.Text = "Start Server"
		Me.Button1.UseVisualStyleBackColor = True
		'
		'Button2
		'
		Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Button2.Location = New System.Drawing.Point(632, 227)
		Me.Button2.Name = "Button2"
		Me.Button2.Size = New System.Drawing.Size(75, 23)
		Me.Button2.TabIndex = 3
		Me.Button2.Text = "Stop Server"
		Me.Button2.UseVisualStyleBackColor = True
		'
		'TextBox1
		'
		Me.TextBox1.Location = New System.Drawing.Point(0, 228)
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Size = New System.Drawing.Size(455, 20)
		Me.TextBox1.TabIndex = 4
		'
		'Button3
		'
		Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Button3.Location = New System.Drawing.Point(451, 228)
		Me.Button3.Name = "Button3"
		Me.Button3.Size = New System.Drawing.Size(48, 20)
		Me.Button3.TabIndex = 5
		Me.Button3.Text = "Send"
		Me.Button3.UseVisualStyleBackColor = True
		'
		'LoginServer
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(737, 273)
		Me.Controls.Add(Me.Button3)
		Me.Controls.Add(Me.TextBox1)
		Me.Controls.Add(Me.Button2)
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.Panel1)
		Me.Controls.Add(Me.StatusStrip1)
		Me.Controls.Add(Me.msgLog)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Name = "LoginServer"
		Me.Text = " Lorlato's Rebirth Server Panel"
		Me.StatusStrip1.ResumeLayout(False)
		Me.StatusStrip1.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents msgLog As System.Windows.Forms.RichTextBox
	Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
	Friend WithEvents ConnectedLabel As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents Button2 As System.Windows.Forms.Button
	Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
	Friend WithEvents Button3 As System.Windows.Forms.Button

End Class
