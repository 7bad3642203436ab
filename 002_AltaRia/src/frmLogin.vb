Imports System.Threading
Imports System.Text
Imports System.Security.Cryptography
Imports System.Media

''' <summary>
''' Login window that reads the credentials, sends them to the login server through Client on a
''' background thread, and reacts to the server's replies, which Client_ReadPacket dispatches to the
''' handlers by header byte.
''' </summary>
Public Class frmLogin

#Region "Main"

#Region "Variables and Pro."

    ''' <summary>
    ''' Cursor position inside MenuBar at the moment the left button went down; FormMouseMove uses
    ''' it as the anchor for dragging.
    ''' </summary>
    Private ptMouseDownLocation As Point
    ''' <summary>
    ''' Seconds left on a server time ban; HandleTimeBanPacket sets it and _ControlLogin counts it
    ''' down once per second on its own thread.
    ''' </summary>
    Dim BanTime As Integer = 0
    Dim WaitForLogin As Boolean = False
    ''' <summary>
    ''' UserName and Password are filled by LoginBtnClick on the UI thread and then read by _Login
    ''' on its worker thread, which overwrites Password with its lowercase MD5 hex.
    ''' </summary>
    Dim UserName As String = ""
    Dim Password As String = ""
    Dim ServerIP As String = My.Settings.ServerIP
    ''' <summary>
    ''' Mixed into the hashes only by SendChangePWPacket; the login packet's hash does not use it.
    ''' </summary>
    Dim Salt As String = "@_X(..x)-!~<"
#End Region

#Region "Buttons"
    'frmLogin Buttons
    Private Sub FormMove(sender As Object, e As MouseEventArgs) Handles MenuBar.MouseDown
        If e.Button = MouseButtons.Left Then
            ptMouseDownLocation = e.Location
        End If
    End Sub
    Private Sub FormMouseMove(sender As Object, e As MouseEventArgs) Handles MenuBar.MouseMove
        If e.Button = MouseButtons.Left Then
            ' Moves the form by the cursor's offset from the anchor; e.g. anchor (10,5) and cursor
            ' now at (14,8) shifts the form 4 right and 3 down, keeping the grabbed point under
            ' the cursor.
            Me.Location = e.Location - ptMouseDownLocation + Me.Location
        End If
    End Sub
    Private Sub FormClose(sender As Object, e As MouseEventArgs) Handles CloseBtn.Click
        ' Ends the whole process with exit code 0 rather than only closing this form.
        Environment.Exit(0)
    End Sub
    Private Sub LoginBtnClick(sender As Object, e As EventArgs) Handles LoginBtn.Click
        LoginBtn.Image = My.Resources.login_button_pressed
        UserName = UserTxT.Text
        Password = PassTxT.Text
        ' Hashing and sending happen off the UI thread; IsBackground lets the process exit without
        ' waiting for this thread.
        Dim StartLogin As New Thread(AddressOf _Login) With {
            .IsBackground = True
        }
        StartLogin.Start()
        ' The username is saved at once, before any server reply, so the next launch prefills it
        ' even if the login fails.
        My.Settings.Username = UserName
        My.Settings.Save()
    End Sub
    Private Sub LoginBtnMouseHover(sender As Object, e As EventArgs) Handles LoginBtn.MouseHover
        LoginBtn.Image = My.Resources.login_button_hover
    End Sub
    Private Sub LoginBtnMouseLeave(sender As Object, e As EventArgs) Handles LoginBtn.MouseLeave
        LoginBtn.Image = My.Resources.login_button_normal
    End Sub
    Public Delegate Sub dlgSetButton(btn As Panel, s As Boolean)
    ''' <summary>
    ''' Target method for dlgSetButton; enables or disables the panel and repaints it immediately.
    ''' </summary>
    Private Sub SetButton(btn As Panel, s As Boolean)
        btn.Enabled = s
        btn.Refresh()
    End Sub
#End Region

#Region "MD5Hash.NET"
    ''' <summary>
    ''' Returns the MD5 digest of the ASCII bytes of strString as 32 uppercase hex characters; every
    ''' caller lowercases the result.
    ''' </summary>
    Public Function CreateMD5(ByVal strString As String) As String
        Dim md5Obj As New MD5CryptoServiceProvider()
        Dim bytesToHash() As Byte
        Dim strResult As String = ""
        Dim tmp As String = ""
        bytesToHash = System.Text.Encoding.ASCII.GetBytes(strString)
        bytesToHash = md5Obj.ComputeHash(bytesToHash)
        Dim i As Integer
        For i = 0 To bytesToHash.Length - 1
            ' Hex drops leading zeros, so byte 0x0A gives "A"; padding it to "0A" keeps each byte
            ' at exactly two characters.
            tmp = Hex(bytesToHash(i))
            If Len(tmp) = 1 Then tmp = "0" & tmp
            strResult &= tmp
        Next
        Return strResult
    End Function
#End Region

#Region "SendPackets"
    ''' <summary>
    ''' Writes into UserTxT, the username box, one formatted line per call.
    ''' </summary>
    Private Sub LogMessage(ByVal message As String, ByVal ParamArray args() As Object)
        UserTxT.AppendText(String.Format(message, args))
        UserTxT.AppendText(Environment.NewLine)
    End Sub
    Private Sub SendPacket(ByVal ParamArray args() As Object)
        ' Packer turns all arguments into one byte array and Client sends it as a single packet;
        ' the first argument is always the header byte.
        Dim Data() As Byte = Me.Packer.Serialize(args)
        Me.Client.Send(Data)
    End Sub

#End Region

#End Region

#Region "Client Stuff"
#Region "Enum Packet"
    ''' <summary>
    ''' Header byte stored as element 0 of each packet; Login is only sent, Token through Validating
    ''' are only received, and ChangePW goes both ways.
    ''' </summary>
    Public Enum PacketHeader As Byte
#Region "SendPackets"
        Login = 0
#End Region
#Region "ReadPackets"
        [Token] = 1
        [TimeBanned] = 2
        [InvalidUserPass] = 3
        [Banned] = 4
        [Validating] = 5
        [ChangePW] = 6
#End Region
    End Enum

#End Region

#Region "ControlStuff"
    'Control
    Private Sub _ControlLogin()
        ' Blocks its own thread one second per step; e.g. BanTime 30 finishes after about 30
        ' seconds.
        While BanTime > 0
            Thread.Sleep(1000)
            BanTime -= 1
        End While
        BanTime = 0
    End Sub
#End Region

#Region "SendPackets"
    Private Sub SendLoginPacket(ByVal User As String, ByVal Pass As String)
        SendPacket(CByte(PacketHeader.Login), User, Pass)
    End Sub
    Public Sub SendChangePWPacket(ByVal User As String, ByVal OldPass As String, ByVal NewPass As String)
        ' The old-password field is lowercase MD5 of lowercase MD5(User+Salt), then lowercase
        ' MD5(OldPass+Salt), then Salt; the new password is sent as a plain lowercase MD5 without
        ' the salt.
        SendPacket(CByte(PacketHeader.ChangePW), User, CreateMD5(CreateMD5(User + Salt).ToLower + CreateMD5(OldPass + Salt).ToLower + Salt).ToLower, CreateMD5(NewPass).ToLower)
    End Sub
#End Region

#Region "ReadPackets"
    Private Sub HandleTokenPacket(ByVal Values() As Object)
        ' Values(1) holds the token; it is saved before this form hides and frmMain opens.
        My.Settings.Token = CStr(Values(1))
        My.Settings.Username = UserName
        My.Settings.Save()
        Me.Hide()
        frmMain.Show()
    End Sub
    Private Sub HandleInvalidPacket(ByVal Values() As Object)
        MsgBox(CStr(Values(1)))
    End Sub
    Private Sub HandleBannedPacket(ByVal Values() As Object)
        MsgBox(CStr(Values(1)))
    End Sub
    Private Sub HandleValidatingPacket(ByVal Values() As Object)
        MsgBox(CStr(Values(1)))
    End Sub
    Private Sub HandleChangePWPacket(ByVal Values() As Object)
        ' Values(1) is compared with two marker strings; any other value is ignored.
        If CStr(Values(1)) = "#PassChanged#" Then
            MsgBox("Your Password has been Changed!" + Environment.NewLine + "Please try to Login again!", MsgBoxStyle.Information, "AltaRia")
            If frmChangePass.IsHandleCreated = True Then
                frmChangePass.Close()
            End If
        ElseIf CStr(Values(1)) = "#NeedPWResett#" Then
            Dim MsgResault As MsgBoxResult = MsgBox("For your Security, please change your Password!", MsgBoxStyle.OkCancel, "AltaRia")
            If MsgResault = MsgBoxResult.Ok Then
                frmChangePass.Show()
            End If

        End If
    End Sub
    Private Sub HandleTimeBanPacket(ByVal Values() As Object)
        MsgBox(String.Format("You are trying to login to fast." + Environment.NewLine + "You where banned for {0:N0} Seconds.", CInt(Values(1))))
        ' Values(1) gives the ban length in seconds, shown above with thousands separators.
        BanTime = CInt(Values(1))
        Dim ControlLogin As New Thread(AddressOf _ControlLogin) With {
            .IsBackground = True
        }
        ControlLogin.Start()

    End Sub
#End Region

#Region "Client"
    Private WithEvents Client As New UserClient()
    Private Packer As New Pack()

    Private Sub Client_ReadPacket(ByVal sender As UserClient, ByVal data() As Byte) Handles Client.ReadPacket
        Dim Values() As Object = Me.Packer.Deserialize(data)
        ' Packets that deserialize to nothing are dropped here, and unknown headers fall through
        ' to Case Else.
        If Values Is Nothing OrElse Values.Length = 0 Then Exit Sub
        Select Case DirectCast(Values(0), PacketHeader)
            Case PacketHeader.Token : HandleTokenPacket(Values)
            Case PacketHeader.TimeBanned : HandleTimeBanPacket(Values)
            Case PacketHeader.InvalidUserPass : HandleInvalidPacket(Values)
            Case PacketHeader.Banned : HandleBannedPacket(Values)
            Case PacketHeader.Validating : HandleValidatingPacket(Values)
            Case PacketHeader.ChangePW : HandleChangePWPacket(Values)
            Case Else : Exit Sub
        End Select
    End Sub
    Private Sub Client_ExceptionThrown(ByVal sender As UserClient, ByVal ex As System.Exception) Handles Client.ExceptionThrown
        MessageBox.Show("An Unhandled Exception has been raised!" + Environment.NewLine + "Please contact a Staff Member", "{Lorlato} Error:Handler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Dim cCrypt As New cCrypt()
        ' The exception text is encrypted with cCrypt before iLog writes it.
        cCrypt.Encrypt(256, ex.ToString(), "Lorlato")
        iLog._Log(iLog.LogLevel.Erro, "Unhandled Exceptio: {0}", cCrypt.EncryptedString)
    End Sub
#End Region

#Region "Login"
    'Login
    Private Sub _Login()
        'Get Passwort Hashed
        Password = CreateMD5(Password).ToLower
        'Send > SendLoginPacket((Username, Password)
        Me.SendLoginPacket(UserName, Password)
    End Sub
#End Region
#End Region

#Region "TryConnect"

    ''' <summary>
    ''' Prefills the saved username, focuses the password box when one exists, connects to port
    ''' 37531, waits a fixed two seconds, then exits if no connection was made.
    ''' </summary>
    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UserTxT.Text = My.Settings.Username
        If My.Settings.Username = "" Then
            UserTxT.Select()
        Else
            PassTxT.Select()
        End If
        UserName = My.Settings.Username
        Me.Client.Connect(ServerIP, 37531)
        Thread.Sleep(2000)
        If Not Me.Client.Connected Then
            MsgBox("LoginServer Is currently offline!" + Environment.NewLine + "Please try again in few Minutes!", MsgBoxStyle.Critical, "AltaRia")
            Environment.Exit(0)
        End If
    End Sub

#End Region

#Region "Enter Like Click"
    Private Sub PassTxT_KeyDown(sender As Object, e As KeyEventArgs) Handles PassTxT.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter in the password box takes the same path as the button; SuppressKeyPress keeps
            ' the key from reaching the text box.
            LoginBtnClick(sender, e)
            e.SuppressKeyPress = True
        End If
    End Sub
#End Region

#Region "Register"
    Private Sub Panel1_Click(sender As Object, e As EventArgs) Handles Panel1.Click
        ' Opens the sign-up page with the system's default handler for the address.
        System.Diagnostics.Process.Start("http://launcher-site.example/index.php?module=SignUp")
    End Sub
#End Region


End Class
