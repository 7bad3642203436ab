''' <summary>Asks for the user name, the current and the new password, and sends the change through frmLogin.</summary>
Public Class frmChangePass
    Inherits Form

    ''' <summary>
    ''' The boxes and the button are Friend WithEvents fields built before New runs, so New only
    ''' adds them and the Handles clause below wires the click.
    ''' </summary>
    Friend WithEvents UserTxT As New TextBox() With {.Location = New Point(120, 12), .Width = 150}
    Friend WithEvents OldPassTxT As New TextBox() With {.Location = New Point(120, 38), .Width = 150, .UseSystemPasswordChar = True}
    Friend WithEvents NewPassTxT As New TextBox() With {.Location = New Point(120, 64), .Width = 150, .UseSystemPasswordChar = True}
    Friend WithEvents ChangeBtn As New Button() With {.Location = New Point(170, 92), .Width = 100, .Text = "Change"}

    Public Sub New()
        Controls.AddRange({UserTxT, OldPassTxT, NewPassTxT, ChangeBtn,
                           New Label() With {.Location = New Point(12, 15), .Text = "Username"},
                           New Label() With {.Location = New Point(12, 41), .Text = "Current Password"},
                           New Label() With {.Location = New Point(12, 67), .Text = "New Password"}})
        ClientSize = New Size(282, 127)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterScreen
        TopMost = True
        Text = "AltaRia - Change Password"
    End Sub

    Private Sub ChangeBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChangeBtn.Click
        ' The three texts go as typed, empty ones too, through the default instance of frmLogin;
        ' this window itself neither checks, clears nor closes anything.
        frmLogin.SendChangePWPacket(UserTxT.Text, OldPassTxT.Text, NewPassTxT.Text)
    End Sub
End Class
