''' <summary>The window that a successful login opens; closing it ends the program.</summary>
Public Class frmMain
    Inherits Form

    Public Sub New()
        Icon = My.Resources.XaraOnline
        ClientSize = New Size(640, 480)
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Text = "AltaRia - " & My.Settings.Username
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        Environment.Exit(0)
    End Sub
End Class
