''' <summary>The main form: shows the splash, then hides itself (it stays the main form) and shows frmLogin.</summary>
Public Class sSplash
    Inherits Form

    Private WithEvents SplashTimer As New Timer() With {.Interval = 2000}

    Public Sub New()
        BackgroundImage = My.Resources.Splash
        ClientSize = BackgroundImage.Size
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub sSplash_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        SplashTimer.Start()
    End Sub

    Private Sub SplashTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles SplashTimer.Tick
        SplashTimer.Stop()
        Me.Hide()
        frmLogin.Show()
    End Sub
End Class
