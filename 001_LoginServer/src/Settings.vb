''' <summary>
''' Loads the database and port settings into its text boxes, writes them to My.Settings and saves
''' them only when Save is clicked, and on closing hands control back to LoginServer by enabling it,
''' calling _Reload(True) and making it movable again.
''' </summary>
Public Class Settings

	Private Sub Settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		txtServer.Text = My.Settings.Server
		txtDB.Text = My.Settings.DB
		txtUser.Text = My.Settings.User
		txtPass.Text = My.Settings.Pass
		txtSrvPort.Text = My.Settings.SrvPort
	End Sub

	Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
		My.Settings.Server = txtServer.Text
		My.Settings.DB = txtDB.Text
		My.Settings.User = txtUser.Text
		My.Settings.Pass = txtPass.Text
		My.Settings.SrvPort = txtSrvPort.Text
		My.Settings.Save()
	End Sub

	Private Sub Settings_FormClosed(ByVal sender As System.Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
		LoginServer.Enabled = True
		LoginServer._Reload(True)
		LoginServer.Moveable = True
	End Sub
End Class
