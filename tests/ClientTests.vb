Imports System.Reflection
Imports AltaRia

''' <summary>The client's windows, run on the tests' window thread against the panel's server.</summary>
Module Client
    ''' <summary>The login window (frmLogin's default instance), loaded and connected.</summary>
    Function Login() As frmLogin
        StartServer()
        Return Run(Function()
                       ' Show on a default instance that is already showing changes nothing, so
                       ' each Login call gives the same window and the tests call it freely.
                       AltaRia.My.Forms.frmLogin.Show()
                       Return AltaRia.My.Forms.frmLogin
                   End Function)
    End Function

    Sub TryLogin(user As String, password As String)
        Run(Sub()
                Login().UserTxT.Text = user
                Login().PassTxT.Text = password
                ' Enter in the password box is the path taken here; RightLoginOpensTheMainWindow
                ' covers the button click instead.
                Raise(Login().PassTxT, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            End Sub)
    End Sub

    Function Xdotool(arguments As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' The output is read to its end before WaitForExit, since a child blocked on a full
            ' output pipe would never exit.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>
    ''' Runs AltaRia.exe as its users start it, dialing this machine (run.sh sets ServerIP), waits up
    ''' to 30 seconds for its visible window with that title, acts on it with xdotool ({0} is the
    ''' window) and expects the program to end.
    ''' </summary>
    Sub AltaRiaEndsAfter(title As String, action As String)
        ' Guards against dialing any other machine: the copied config must hold the loopback
        ' address.
        Assert.Contains("<value>127.0.0.1</value>", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AltaRia.exe.config")))
        Using program As Process = Process.Start(New ProcessStartInfo("mono", "AltaRia.exe") With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
            Dim window As String = ""
            ' 300 tries 100 ms apart give the 30 seconds; the loop also stops once the program has
            ' exited, and the assertion below then fails for want of a window.
            For i As Integer = 1 To 300
                window = Xdotool("search --onlyvisible --name " & title)
                If window <> "" OrElse program.HasExited Then Exit For
                Thread.Sleep(100)
            Next
            Assert.NotEqual("", window)
            Xdotool(String.Format(action, window))
            Assert.True(program.WaitForExit(20000))
            Assert.Equal(0, program.ExitCode)
        End Using
    End Sub
End Module

''' <summary>
''' xUnit never runs two tests of one collection at the same time, so tests sharing the panel, its
''' server and the client's default forms do not overlap.
''' </summary>
<Collection("1 Offline")>
Public Class OfflineTests
    <Fact>
    Public Sub NoServerSaysOfflineAndEnds()
        ' No StartServer call here, so the client finds nothing listening; Return on a window
        ' titled exactly AltaRia must end it with code 0.
        AltaRiaEndsAfter("^AltaRia$", "key --window {0} Return")
    End Sub
End Class

<Collection("3 Splash")>
Public Class SplashTests
    <Fact>
    Public Sub SplashGivesWayToTheFilledLoginWindow()
        StartServer()
        ' Set before the splash shows, so the login window that follows can fill the name in.
        AltaRia.My.Settings.Username = "alice"
        Dim splash As sSplash = Run(Function()
                                        AltaRia.My.Forms.sSplash.Show()
                                        Return AltaRia.My.Forms.sSplash
                                    End Function)
        Assert.True(Run(Function() splash.Visible AndAlso splash.BackgroundImage IsNot Nothing))
        ' The splash waits out its 2000 ms timer before hiding, hence WaitFor rather than a direct
        ' check.
        Assert.True(WaitFor(Function() Not splash.Visible AndAlso AltaRia.My.Forms.frmLogin.Visible))
        Assert.Equal("alice", Run(Function() Login().UserTxT.Text))
        Assert.True(Run(Function() Login().ActiveControl Is Login().PassTxT))
    End Sub
End Class

<Collection("4 Logins")>
Public Class ClientTests
    <Fact>
    Public Sub RightLoginOpensTheMainWindow()
        Run(Sub()
                Login().UserTxT.Text = "alice"
                Login().PassTxT.Text = "secret"
                Raise(Login().LoginBtn, "OnClick", EventArgs.Empty)
                ' My.Resources gives a new Bitmap on each access, so the images are compared by
                ' their corner pixel.
                Assert.Equal(AltaRia.My.Resources.login_button_pressed.GetPixel(0, 0), DirectCast(Login().LoginBtn.Image, Bitmap).GetPixel(0, 0))
            End Sub)
        Assert.True(WaitFor(Function() AltaRia.My.Forms.frmMain.Visible))
        Assert.False(Run(Function() AltaRia.My.Forms.frmLogin.Visible))
        Assert.Equal("AltaRia - alice", Run(Function() AltaRia.My.Forms.frmMain.Text))
        ' 32 upper-case hex digits, the shape of a 16-byte token written as hex.
        Assert.Matches("^[0-9A-F]{32}$", AltaRia.My.Settings.Token)
    End Sub

    <Fact>
    Public Sub ServerAnswersAreShown()
        TryLogin("dave", "secret")
        Assert.Equal("Your Account is currently banned!", AnswerMessageBox(DialogResult.OK))
        ' Three wrong passwords for ivan and then the right one must bring the ban message with a
        ' wait of 10 to 15 seconds.
        For i As Integer = 1 To 3
            TryLogin("ivan", "wrong")
            Assert.Equal("Invalid Username or Password", AnswerMessageBox(DialogResult.OK))
        Next
        TryLogin("ivan", "secret")
        Assert.Matches("You where banned for 1[0-5] Seconds\.$", AnswerMessageBox(DialogResult.OK))
        ' BanTime is private, so it is read by reflection; it must turn positive and then fall,
        ' which shows the countdown runs.
        Dim banTime As FieldInfo = GetType(frmLogin).GetField("BanTime", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.True(WaitFor(Function() CInt(banTime.GetValue(Login())) > 0))
        Dim left As Integer = Run(Function() CInt(banTime.GetValue(Login())))
        Assert.InRange(left, 1, 15)
        Assert.True(WaitFor(Function() CInt(banTime.GetValue(Login())) < left))
    End Sub

    <Fact>
    Public Sub PasswordResetGoesThroughTheChangeWindow()
        TryLogin("grace", "old")
        Assert.Equal("For your Security, please change your Password!", AnswerMessageBox(DialogResult.OK))
        Assert.True(WaitFor(Function() AltaRia.My.Forms.frmChangePass.Visible))
        Run(Sub()
                Dim window As frmChangePass = AltaRia.My.Forms.frmChangePass
                window.UserTxT.Text = "grace"
                window.OldPassTxT.Text = "old"
                window.NewPassTxT.Text = "new"
                ' PerformClick runs ChangeBtn_Click, which sends the three texts through frmLogin.
                window.ChangeBtn.PerformClick()
            End Sub)
        Assert.StartsWith("Your Password has been Changed!", AnswerMessageBox(DialogResult.OK))
        Assert.True(WaitFor(Function() Not AltaRia.My.Forms.frmChangePass.Visible))
    End Sub

    <Fact>
    Public Sub ButtonImagesAndDragging()
        Run(Sub()
                Dim window As frmLogin = Login()
                Raise(window.LoginBtn, "OnMouseHover", EventArgs.Empty)
                Assert.Equal(AltaRia.My.Resources.login_button_hover.GetPixel(0, 0), DirectCast(window.LoginBtn.Image, Bitmap).GetPixel(0, 0))
                Raise(window.LoginBtn, "OnMouseLeave", EventArgs.Empty)
                Assert.Equal(AltaRia.My.Resources.login_button_normal.GetPixel(0, 0), DirectCast(window.LoginBtn.Image, Bitmap).GetPixel(0, 0))
                Dim start As Point = window.Location
                Raise(window.MenuBar, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
                Raise(window.MenuBar, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 30, 25, 0))
                ' Mouse down at (10, 10) and a move to (30, 25) must shift the window by the
                ' difference, (20, 15).
                Assert.Equal(start + New Size(20, 15), window.Location)
            End Sub)
    End Sub

    <Fact>
    Public Sub ClosePanelEndsTheProgram()
        StartServer()
        ' A click at (286, 40) inside the login window must end the client with code 0.
        AltaRiaEndsAfter("^Lorlato.~.Login$", "mousemove --window {0} 286 40 click 1")
    End Sub

    <Fact>
    Public Sub GlasRtbKeepsTheStockClassWhereMsftEditIsMissing()
        Run(Sub()
                Using window As New Form(), box As New GlasRtb()
                    window.Controls.Add(box)
                    window.Show()
                    Assert.True(box.IsHandleCreated)
                    ' CreateParams is protected, so it is read through reflection on the shown
                    ' control.
                    Dim params As CreateParams = DirectCast(GetType(GlasRtb).GetProperty("CreateParams", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box), CreateParams)
                    Assert.NotEqual("RICHEDIT50W", params.ClassName)
                End Using
            End Sub)
    End Sub
End Class

<Collection("5 Connection error")>
Public Class ConnectionErrorTests
    <Fact>
    Public Sub LostConnectionIsShownAndLoggedEncrypted()
        Login()
        Dim errorLog As String = Path.Combine(Application.StartupPath, "LogFiles", "ErrorLog_" & Date.Now.ToString("ddMMyyyy") & ".txt")
        File.Delete(errorLog)
        ' Button2 stops the server, which drops this client; the client must then show and log the
        ' unhandled exception.
        Run(Sub() Panel.Button2.PerformClick())
        Assert.StartsWith("An Unhandled Exception has been raised!", AnswerMessageBox(DialogResult.OK))
        Assert.True(WaitFor(Function() File.Exists(errorLog)))
        Dim line As String = File.ReadAllLines(errorLog).Single()
        ' After the time, the message must be one Base64 string, and no plain exception text may
        ' appear past the 30th character.
        Assert.Matches("^\[Error\] \t\d\d:\d\d:\d\d : Unhandled Exceptio: [A-Za-z0-9+/]+=*$", line)
        Assert.DoesNotContain("Exception:", line.Substring(30))
    End Sub

    <Fact>
    Public Sub EachLogLevelHasItsFile()
        Dim files() As String = {"InfoLog_", "UserLog_", "ErrorLog_", "UserReports_", "TRAMALog_"}
        For level As Integer = 0 To 4
            ' Level n must land in files(n); the doubled braces are format escapes that must reach
            ' the log as {}.
            iLog._Log(CType(level, iLog.LogLevel), "entry {0} {{}}", level)
            Dim lines() As String = File.ReadAllLines(Path.Combine(Application.StartupPath, "LogFiles", files(level) & Date.Now.ToString("ddMMyyyy") & ".txt"))
            Assert.EndsWith(" : entry " & level & " {}", lines.Last())
        Next
    End Sub
End Class
