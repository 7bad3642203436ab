<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogin))
        Me.PassTxT = New System.Windows.Forms.TextBox()
        Me.MenuBar = New System.Windows.Forms.Panel()
        Me.CloseBtn = New System.Windows.Forms.Panel()
        Me.UserTxT = New System.Windows.Forms.TextBox()
        Me.LoginBtn = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        CType(Me.LoginBtn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PassTxT
        '
        Me.PassTxT.BackColor = System.Drawing.Color.FromArgb(CType(CType(34, Byte), Integer), CType(CType(36, Byte), Integer), CType(CType(41, Byte), Integer))
        Me.PassTxT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassTxT.ForeColor = System.Drawing.Color.FromArgb(CType(CType(13, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(161, Byte), Integer))
        Me.PassTxT.Location = New System.Drawing.Point(37, 136)
        Me.PassTxT.Name = "PassTxT"
        Me.PassTxT.Size = New System.Drawing.Size(146, 20)
        Me.PassTxT.TabIndex = 1
        Me.PassTxT.UseSystemPasswordChar = True
        '
        'MenuBar
        '
        Me.MenuBar.BackColor = System.Drawing.Color.Transparent
        Me.MenuBar.Location = New System.Drawing.Point(0, 0)
        Me.MenuBar.Name = "MenuBar"
        Me.MenuBar.Size = New System.Drawing.Size(222, 64)
        Me.MenuBar.TabIndex = 901
        '
        'CloseBtn
        '
        Me.CloseBtn.BackColor = System.Drawing.Color.Transparent
        Me.CloseBtn.Location = New System.Drawing.Point(228, 12)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.Size = New System.Drawing.Size(35, 49)
        Me.CloseBtn.TabIndex = 902
        '
        'UserTxT
        '
        Me.UserTxT.BackColor = System.Drawing.Color.FromArgb(CType(CType(34, Byte), Integer), CType(CType(36, Byte), Integer), CType(CType(41, Byte), Integer))
        Me.UserTxT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UserTxT.ForeColor = System.Drawing.Color.FromArgb(CType(CType(13, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(161, Byte), Integer))
        Me.UserTxT.Location = New System.Drawing.Point(37, 89)
        Me.UserTxT.Name = "UserTxT"
        Me.UserTxT.Size = New System.Drawing.Size(146, 20)
        Me.UserTxT.TabIndex = 0
        '
        'LoginBtn
        '
        Me.LoginBtn.BackColor = System.Drawing.Color.Transparent
        Me.LoginBtn.Image = My.Resources.Resources.login_button_normal
        Me.LoginBtn.Location = New System.Drawing.Point(27, 178)
        Me.LoginBtn.Name = "LoginBtn"
        Me.LoginBtn.Size = New System.Drawing.Size(100, 45)
        Me.LoginBtn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.LoginBtn.TabIndex = 903
        Me.LoginBtn.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Panel1.Location = New System.Drawing.Point(139, 183)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(107, 16)
        Me.Panel1.TabIndex = 904
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(43, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.Panel2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Panel2.Location = New System.Drawing.Point(139, 205)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(107, 16)
        Me.Panel2.TabIndex = 905
        '
        'frmLogin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.LorlatoLoginPanel
        Me.ClientSize = New System.Drawing.Size(275, 250)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.LoginBtn)
        Me.Controls.Add(Me.UserTxT)
        Me.Controls.Add(Me.CloseBtn)
        Me.Controls.Add(Me.MenuBar)
        Me.Controls.Add(Me.PassTxT)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Lorlato ~ Login"
        Me.TopMost = True
        CType(Me.LoginBtn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PassTxT As System.Windows.Forms.TextBox
    Friend WithEvents MenuBar As System.Windows.Forms.Panel
    Friend WithEvents CloseBtn As System.Windows.Forms.Panel
    Friend WithEvents UserTxT As System.Windows.Forms.TextBox
    Friend WithEvents LoginBtn As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel

End Class
