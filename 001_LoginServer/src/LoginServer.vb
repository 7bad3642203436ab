Imports System.IO
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient

Public Class LoginServer

#Region "Packets(Constants etc)"
	Enum PacketHeader As Byte
		Login = 0
		Token = 1
		TimeBanned = 2
		InvalidUserPass = 3
		Banned = 4
		Validating = 5
		ChangePW = 6
	End Enum
#End Region

	''' <summary>
	''' Connection, packet and error events from this listener are handled by the Server_* methods
	''' below, and each connected client carries a User object in UserState.
	''' </summary>
	Private WithEvents Server As New ServerListener
	Private Packer As New Pack
	''' <summary>
	''' IP addresses that have already been given a firewall block rule by Server_ClientReadPacket;
	''' the list lives in memory only, so it starts empty on each run.
	''' </summary>
	Private BannedIPs As New List(Of String)
	Private Salt As String = "@_X(..x)-~ää"
	''' <summary>
	''' Each line of this file has the form "username*unban time", appended by HandleLoginPacket and
	''' pruned by _UserIsTimeBanned.
	''' </summary>
	Private BannedUsersList As String = Application.StartupPath & "\timeban.txt"
	Private bMoveable As Boolean = True

	Public Delegate Sub dlgSetRichTextBox(ByVal rtb As RichTextBox, ByVal s As String)
	Public Delegate Sub dlgSetStatusLabel(ByVal lssl As ToolStripStatusLabel, ByVal s As String)

	Private Sub ClearRichTextBox(ByVal rtb As RichTextBox)
		rtb.Clear()
		rtb.Refresh()
	End Sub

	Private Sub SetRichTextBox(ByVal rtb As RichTextBox, ByVal s As String)
		rtb.AppendText(s)
		rtb.AppendText(Environment.NewLine)

		' Moving the caret to the end and scrolling keeps the newest log line in view.
		rtb.SelectionStart = rtb.Text.Length
		rtb.ScrollToCaret()
	End Sub

	Private Sub SetStatusLabel(ByVal lssl As ToolStripStatusLabel, ByVal s As String)
		lssl.Text = s
	End Sub

	''' <summary>
	''' Formats with String.Format and then uses Invoke to run the append on the form's UI thread,
	''' so this can be called from any thread, such as the _Clear thread, and it waits until the
	''' text is added.
	''' </summary>
	Private Sub LogMessage(ByVal s As String, ByVal ParamArray args() As Object)
		Dim d As dlgSetRichTextBox = AddressOf SetRichTextBox

		Dim t As String
		t = String.Format(s, args)

		Invoke(d, New Object() {msgLog, t})
	End Sub

	''' <summary>
	''' Every outgoing packet is an object array whose first element is a PacketHeader byte,
	''' followed by that packet's values.
	''' </summary>
	Private Sub SendToClient(ByVal client As ServerClient, ByVal ParamArray args() As Object)
		Dim buffer() As Byte = Packer.Serialize(args)
		client.Send(buffer)
	End Sub

	''' <summary>
	''' Returns the seconds left on this user's time ban, or 0 if the file is missing or no entry
	''' applies, and rewrites the file so that only other users' lines and this user's unexpired
	''' lines remain.
	''' </summary>
	Private Function _UserIsTimeBanned(ByVal Username As String) As Integer
		Dim KeptItems As New ArrayList()
		Dim TimeLeft As Integer = 0
		Dim CurrentTime As DateTime = DateTime.Now

		If Not File.Exists(BannedUsersList) Then
			Return 0
		End If

		Using r As IO.StreamReader = File.OpenText(BannedUsersList)
		Dim item As String
		While (r.Peek() <> -1)
			item = r.ReadLine()
			' Lines that belong to other users are always kept. If the user has several lines, the
			' last one read decides TimeLeft.
			If item.Split("*"c)(0) = Username Then
				Dim Unbantime As DateTime = DateTime.Parse(item.Split("*"c)(1))
				Dim Diff As TimeSpan = Unbantime.Subtract(CurrentTime)
				' Only the Seconds component of the remaining time is checked and returned; an
				' expired entry is dropped because it is not added to KeptItems.
				If Diff.Seconds > 0 Then
					TimeLeft = Diff.Seconds
					KeptItems.Add(item)
				Else
					TimeLeft = 0
				End If
			Else
				KeptItems.Add(item)
			End If
		End While
		End Using

		' The file is deleted and rewritten from KeptItems, so when the list is empty an empty
		' file is left in its place.
		If IO.File.Exists(BannedUsersList) Then
			IO.File.Delete(BannedUsersList)
		End If
		Dim Ft As New IO.StreamWriter(BannedUsersList, True)
		For Each sItem As String In KeptItems
			Ft.WriteLine(sItem)
		Next sItem
		Ft.Flush()
		Ft.Close()

		Return TimeLeft
	End Function

	''' <summary>
	''' Hashes the ASCII bytes of the string and builds the upper-case hex text two digits per byte;
	''' for example, byte 10 gives Hex "A", which is padded to "0A", so the 16-byte MD5 result
	''' always becomes 32 characters.
	''' </summary>
	Public Function MD5StringHash(ByVal strString As String) As String
		Dim Md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
		Dim byteArr() As Byte
		Dim byteHash() As Byte
		Dim strResult As String
		Dim strHex As String

		strResult = ""
		strHex = ""

		byteArr = System.Text.Encoding.ASCII.GetBytes(strString)
		byteHash = Md5.ComputeHash(byteArr)

		For i As Integer = 0 To byteHash.Length - 1
			strHex = Hex(byteHash(i))
			If Len(strHex) = 1 Then
				strHex = "0" & strHex
			End If
			strResult &= strHex
		Next
		Return strResult
	End Function

	''' <summary>
	''' The token is sent only after HandleLoginPacket has set user.Auth, so a client that has not
	''' authenticated never receives one.
	''' </summary>
	Private Sub SendTokenPacket(ByVal client As ServerClient, ByVal message As String)
		Dim user As User = DirectCast(client.UserState, User)

		If user.Auth = True Then
			SendToClient(client, CByte(PacketHeader.Token), message)
		End If
	End Sub

	Private Sub SendTimeBannedPacket(ByVal client As ServerClient, ByVal Seconds As Integer)
		SendToClient(client, CByte(PacketHeader.TimeBanned), Seconds)
	End Sub

	Private Sub SendInvalidPacket(ByVal client As ServerClient)
		SendToClient(client, CByte(PacketHeader.InvalidUserPass), "Invalid Username or Password")
	End Sub

	Private Sub SendBannedPacket(ByVal client As ServerClient)
		SendToClient(client, CByte(PacketHeader.Banned), "Your Account is currently banned!")
	End Sub

	Private Sub SendValidatingPacket(ByVal client As ServerClient)
		SendToClient(client, CByte(PacketHeader.Validating), "Please Validate your Account!")
	End Sub

	Private Sub SendChangePWPacket(ByVal client As ServerClient, ByVal s As String)
		SendToClient(client, CByte(PacketHeader.ChangePW), s)
	End Sub

	Public Delegate Sub dlgClearRichTextBox(ByVal rtb As RichTextBox)
	''' <summary>
	''' Runs on the background thread started in LoginServer_Load and loops forever, clearing the
	''' log and restarting the stopwatch once the elapsed minutes exceed 58.
	''' </summary>
	Private Sub _Clear()
		Dim d As dlgClearRichTextBox = AddressOf ClearRichTextBox
		Dim timer As New Stopwatch()

		timer.Start()
		While True
			If timer.Elapsed.Minutes > 58 Then
				Invoke(d, New Object() {msgLog})
				timer.Reset()
				timer.Start()
			End If
		End While
	End Sub

	''' <summary>
	''' values(1) to values(3) hold the user name, the current password and the new password, and
	''' all three are passed through AddSlashes before use.
	''' </summary>
	Private Sub HandleChangePWPacket(ByVal client As ServerClient, ByVal values() As Object)
		Dim UserName As String = AddSlashes(DirectCast(values(1), String))
		Dim CurrentPW As String = AddSlashes(DirectCast(values(2), String))
		Dim NewPW As String = AddSlashes(DirectCast(values(3), String))
		Dim UserPW As String = ""

		Dim ConnString As String = "Server=" & My.Settings.Server & ";Database=" & My.Settings.DB & ";User=" & My.Settings.User & ";Pwd=" & My.Settings.Pass & ";"
		Using SqlConnection As New SqlConnection(ConnString)

			Dim SelectCmd As String = "SELECT sUserPass FROM tAccounts where sUsername = @Username"

			Dim cmdCheckUser As New SqlCommand(SelectCmd)
			cmdCheckUser.Parameters.AddWithValue("@Username", UserName)
			cmdCheckUser.CommandType = CommandType.Text
			cmdCheckUser.Connection = SqlConnection

			SqlConnection.Open()

			Dim drResults As SqlDataReader = cmdCheckUser.ExecuteReader
			If drResults.Read() Then
				UserPW = drResults("sUserPass").ToString
			Else
				LogMessage("User {0} tryed to Change his pass but failed!", UserName)
				SendInvalidPacket(client)
				drResults.Close()
				SqlConnection.Close()
				SqlConnection.Dispose()
				Exit Sub
			End If
			drResults.Close()

			' The escaped current password must match the stored sUserPass exactly; a missing
			' user, a wrong password and a failed update all answer with the same InvalidUserPass
			' packet.
			If (String.Compare(UserPW, CurrentPW) = 0) Then
				Try
					' Setting nAuthID to 3 moves the account past the 0, 1 and 2 checks in
					' HandleLoginPacket, so an account flagged with "#NeedPWResett#" can log in
					' again after this update.
					Dim UpdateCmd As String = "UPDATE tAccounts SET sUserPass = @NewPass, nAuthID = 3 WHERE sUsername = @Usern"
					Dim cmdUpdateUser As New SqlCommand(UpdateCmd)

					cmdUpdateUser.Parameters.AddWithValue("@NewPass", NewPW)
					cmdUpdateUser.Parameters.AddWithValue("@Usern", UserName)

					cmdUpdateUser.CommandType = CommandType.Text
					cmdUpdateUser.Connection = SqlConnection

					cmdUpdateUser.ExecuteNonQuery()

					SendChangePWPacket(client, "#PassChanged#")
				Catch ex As Exception
					SqlConnection.Close()
					SqlConnection.Dispose()

					LogMessage("Failed to Change Pass of User {0}" & Environment.NewLine & "Error: {1}", UserName, ex.ToString)
					SendInvalidPacket(client)
				End Try
			Else
				LogMessage("User {0} entered wrong Pass!", UserName)
				SendInvalidPacket(client)
			End If
			SqlConnection.Close()
			SqlConnection.Dispose()
		End Using
	End Sub

	''' <summary>
	''' Values(1) is the user name and Values(2) the password. The steps run in order: time-ban
	''' check, account lookup, nAuthID gate, then the password comparison.
	''' </summary>
	Private Sub HandleLoginPacket(ByVal client As ServerClient, ByVal Values() As Object)
		Dim user As User = DirectCast(client.UserState, User)
		Dim Username As String = AddSlashes(DirectCast(Values(1), String))
		Dim Password As String = AddSlashes(DirectCast(Values(2), String))

		' The time-ban file is checked before the database, so a banned name gets the TimeBanned
		' packet without any query.
		Dim banned As Integer = _UserIsTimeBanned(Username)
		If banned >= 1 Then
			SendTimeBannedPacket(client, banned)
			Exit Sub
		End If
		Dim UserPW As String = ""
		Dim UserAuth As String

		Dim ConnString As String = "Server=" & My.Settings.Server & ";Database=" & My.Settings.DB & ";User=" & My.Settings.User & ";Pwd=" & My.Settings.Pass & ";"
		Using SqlConnection As New SqlConnection(ConnString)

			Dim SelectCmd As String = "SELECT nEMID, sUserPass, nAuthID, nStatus FROM tAccounts where sUsername = @Username"

			Dim cmdCheckUser As New SqlCommand(SelectCmd)
			cmdCheckUser.Parameters.AddWithValue("@Username", Username)
			cmdCheckUser.CommandType = CommandType.Text
			cmdCheckUser.Connection = SqlConnection

			SqlConnection.Open()

			Dim drResults As SqlDataReader = cmdCheckUser.ExecuteReader
			If drResults.Read() Then
				' The endpoint address and nEMID are stored on the connection's User before the
				' password is checked, so they are set even for a failed attempt.
				user.sIP = client.EndPoint.Address.ToString
				user.nEMID = CInt(drResults("nEMID").ToString)
				UserPW = drResults("sUserPass").ToString
				UserAuth = drResults("nAuthID").ToString
				Dim UserStatus As String = drResults("nStatus").ToString
			Else
				LogMessage("No Record found: {0}", Username)
				SendInvalidPacket(client)
				SqlConnection.Close()
				SqlConnection.Dispose()
				Exit Sub
			End If
			SqlConnection.Close()
			SqlConnection.Dispose()
		End Using

		' nAuthID 0 means banned, 1 means awaiting validation and 2 means a password reset is
		' needed; each sends its own packet and stops before the password is compared.
		If UserAuth = "0" Then
			SendBannedPacket(client)
			Exit Sub
		End If

		If UserAuth = "1" Then
			SendValidatingPacket(client)
			Exit Sub
		End If

		If UserAuth = "2" Then
			SendChangePWPacket(client, "#NeedPWResett#")
			Exit Sub
		End If

		' The escaped password is compared with the stored value as is, so a password containing
		' any character that AddSlashes escapes matches only if the stored value holds the escaped
		' form.
		If Password = UserPW Then
			user.Auth = True
			LogMessage("""{0}"" authentificated", Username)
			LogMessage("Generating Token for ""{0}""", Username)
			Dim Token As String = user._GenerateToken()
			LogMessage("Token for ""{0}"" generated - Token: ""{1}""", Username, Token)
			SendTokenPacket(client, Token)
		Else
			' The failure count lives on the User created in Server_ClientStateChanged, so it only
			' counts failures on one connection.
			user.TimeBannCnt = user.TimeBannCnt + 1
			LogMessage("""{0}"" entered wrong Password - Count: {1}", Username, user.TimeBannCnt)
			SendInvalidPacket(client)
			' On the third wrong password on one connection, a line with an unban time 15 seconds
			' ahead is appended and the count goes back to 0, so the next three failures can add
			' another entry.
			If user.TimeBannCnt = 3 Then
				Dim DateAndTime As DateTime = DateTime.Now
				Dim Unban As DateTime = DateAndTime.AddSeconds(15)
				Dim TB_file As IO.StreamWriter = File.AppendText(BannedUsersList)
				TB_file.WriteLine(String.Format("{0}*{1}", Username, Unban.ToString))
				TB_file.Flush()
				TB_file.Close()
				user.TimeBannCnt = 0
			End If
		End If
	End Sub

	Private Sub LoginServer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim cleanup As New Thread(AddressOf _Clear)
		cleanup.IsBackground = True
		cleanup.Start()
		ConnectedLabel.Text = "Server not Running"
	End Sub

	''' <summary>
	''' Puts a backslash before every character in the regex class, where $0 is the whole match; if
	''' Regex.Replace throws, the input is returned unchanged and the error is logged.
	''' </summary>
	Function AddSlashes(ByVal InputTxt As String) As String
		Dim Result As String = InputTxt
		Try
			Result = Regex.Replace(InputTxt, "[\000\010\011\012\015\032\042\047\134\140]", "\$0")
		Catch ex As Exception
			LogMessage("Failed to add Slashes for Value {0}" & Environment.NewLine & "Error: {1}", InputTxt, ex.ToString)
		End Try
		Return Result
	End Function

	''' <summary>
	''' The first deserialized value is the header. An empty or undecodable packet drops the client,
	''' Login and ChangePW are handled, and any other header gets the sender's IP blocked.
	''' </summary>
	Private Sub Server_ClientReadPacket(ByVal sender As ServerListener, ByVal client As ServerClient, ByVal data() As Byte) Handles Server.ClientReadPacket
		Dim objs As Object() = Packer.Deserialize(data)
		If (objs Is Nothing OrElse objs.Length = 0) Then
			client.Disconnect()
		Else
			Dim eHeader As PacketHeader = DirectCast(objs(0), PacketHeader)
			If eHeader = PacketHeader.Login Then
				HandleLoginPacket(client, objs)
			ElseIf eHeader = PacketHeader.ChangePW Then
				HandleChangePWPacket(client, objs)
			Else
				Dim IsBanItem As Boolean = False
				Dim ep As System.Net.IPEndPoint = client.EndPoint
				For Each IP As String In BannedIPs
					If IP = ep.Address.ToString Then
						IsBanItem = True
					End If
				Next
				' An IP already in BannedIPs only has its connections closed with the cports tool
				' in the startup folder; a new IP first gets an inbound Block rule written to the
				' Windows Firewall rules registry key.
				If IsBanItem = True Then
					Shell(Application.StartupPath & "\cports" & " " & "/close" & " " & "*" & " " & "*" & " " & ep.Address.ToString & " " & "*", AppWinStyle.MinimizedFocus)
					client.Disconnect()
					Exit Sub
				Else
					BannedIPs.Add(ep.Address.ToString)
					Dim BanKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\services\SharedAccess\Parameters\FirewallPolicy\FirewallRules", True)
					BanKey.SetValue("LOGINSERVERBAN_" & ep.Address.ToString & "#" & GeneratePassword(), "v2.10|Action=Block|Active=TRUE|Dir=In|RA4=" & ep.Address.ToString & "|Name=LOGINSERVERBAN_" & ep.Address.ToString & "#" & GeneratePassword() & "|")
					BanKey.Close()
					Shell(Application.StartupPath & "\cports" & " " & "/close" & " " & "*" & " " & "*" & " " & ep.Address.ToString & " " & "*", AppWinStyle.MinimizedFocus)
					client.Disconnect()
					Exit Sub
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Returns 8 characters picked at random from the 26 capital letters and 10 digits; a new
	''' Random is made on each call.
	''' </summary>
	Function GeneratePassword()
		Dim allowed As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
		Dim r As New Random
		'The final password is stored in this StringBuilder 
		Dim sb As New System.Text.StringBuilder
		'Add x number of random chars
		Dim x As Integer = 1
		For x = 1 To 8
			'Select a random char ... substring it ...and add it to the StringBuilder
			Dim i As Integer = r.Next(0, allowed.Length)
			sb.Append(allowed.Substring(i, 1))
		Next
		Return sb.ToString

	End Function

	Private Sub Server_ClientStateChanged(ByVal sender As ServerListener, ByVal client As ServerClient, ByVal connected As Boolean) Handles Server.ClientStateChanged
		If connected = True Then
			LogMessage("Client with IP [{0}] connected!", client.EndPoint)
		Else
			LogMessage("Client with IP [{0}] disconnected!", client.EndPoint)
		End If

		' A fresh User is attached on every connect, so Auth and TimeBannCnt start over for each
		' connection.
		If connected Then
			client.UserState = New User
		End If
	End Sub

	Private Sub Server_ClientExceptionThrown(ByVal sender As ServerListener, ByVal client As ServerClient, ByVal ex As System.Exception) Handles Server.ClientExceptionThrown
		' Client exceptions whose text contains this phrase are not logged.
		If Not ex.ToString.Contains("Remotehost geschlossen") Then
			LogMessage("Client [{1}] got an Exception: {0}", ex.ToString, client.EndPoint)
		End If
	End Sub

	Private Sub Server_ExceptionThrown(ByVal sender As ServerListener, ByVal ex As System.Exception) Handles Server.ExceptionThrown
		' Listener exceptions whose text contains "E/A" are not logged.
		If Not ex.ToString.Contains("E/A") Then
			LogMessage("Exception: {0}", ex.ToString)
		End If
	End Sub

	Private Sub Server_StateChanged(ByVal sender As ServerListener, ByVal listening As Boolean) Handles Server.StateChanged
		If listening = True Then
			LogMessage("Server Started")
		Else
			LogMessage("Server Stopped")
		End If
	End Sub

	''' <summary>
	''' Disables this form and its controls while Settings is shown and locks moving; UpdateConfig's
	''' LoginPort branch is the code here that enables them again.
	''' </summary>
	Private Sub Panel1_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.Click
		Me.Enabled = False
		Settings.Show()
		_Reload(False)
		Moveable = False
	End Sub

	Public Sub _Reload(ByVal Allow As Boolean)
		For Each c As Control In Me.Controls
			c.Enabled = Allow
		Next
	End Sub

	''' <summary>
	''' Read by WndProc; when False, the window cannot be dragged by its caption or maximized.
	''' </summary>
	Public Overridable Property Moveable() As Boolean
		Get
			Return bMoveable
		End Get
		Set(ByVal value As Boolean)
			If bMoveable <> value Then
				bMoveable = value
			End If
		End Set
	End Property

	Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
		' &H117 is WM_INITMENUPOPUP, and the high word of LParam is nonzero only for the window
		' (system) menu; there the Maximize item (&HF030) is enabled, or grayed and disabled with
		' flag 3 when Moveable is False.
		If m.Msg = &H117 Then
			Dim cmd As Integer = m.LParam.ToInt32() \ &H10000
			If cmd <> 0 Then
				Dim Can As Integer = 0
				If (Not Moveable) Then Can = 3
				EnableMenuItem(m.WParam, &HF030, &H0 Or Can)
			End If
		End If
		' When Moveable is False, two messages are swallowed: a non-client left-button press on
		' the caption (&HA1 with hit test 2) and a maximize system command (&H112 with &HF030
		' after masking the low four bits).
		If Moveable OrElse (Not (m.Msg = &HA1 AndAlso m.WParam.ToInt32() = 2) AndAlso Not (m.Msg = &H112 AndAlso (m.WParam.ToInt32() And &HFFF0) = &HF030)) Then MyBase.WndProc(m)
	End Sub

	Private Declare Function EnableMenuItem Lib "user32.dll" (ByVal hMenu As IntPtr, ByVal uIDEnableItem As Integer, ByVal uEnable As Integer) As Integer

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		If Server.Listening = False Then
			' CUShort throws for a setting outside 0 to 65535, and Listen is only called when the
			' server is not already listening.
			Server.Listen(CUShort(My.Settings.SrvPort))
			ConnectedLabel.Text = "Server is Running on Port: " & My.Settings.SrvPort
		Else
			ConnectedLabel.Text = "Server is already running on Port: " & My.Settings.SrvPort
		End If
	End Sub

	Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
		Server.Disconnect()
		ConnectedLabel.Text = "Server not Running"
	End Sub

	''' <summary>
	''' Shared by TextBox1 KeyDown, which runs the command only on Enter, and Button3 Click, which
	''' always runs it; the text box is cleared after each run.
	''' </summary>
	Private Sub CommandParser_Handle(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.KeyDown, Button3.Click
		If TypeOf sender Is TextBox Then
			If ((CType(e, KeyEventArgs)).KeyData = Keys.Enter) Then
				CommandParser(TextBox1.Text)
				TextBox1.Text = ""
			End If
		Else
			CommandParser(TextBox1.Text)
			TextBox1.Text = ""
		End If
	End Sub

	''' <summary>
	''' The command word is the text before the first space; the rest of the split array goes to the
	''' handler.
	''' </summary>
	Private Sub CommandParser(ByVal str As String)
		Dim spl As String() = str.Split(" "c)
		Dim text As String = spl(0)

		If text = "/help" Then
			PrintUsage()
		ElseIf text = "/say" Then
			Say(spl)
		ElseIf text = "/uc" Then
			UpdateConfig(spl)
		Else
			msgLog.AppendText("Command not found - Use /help to print a list of available commands!" & Environment.NewLine)
		End If
	End Sub

	Private Sub PrintUsage()
		Dim newline As String = Environment.NewLine
		Dim usage As String = "Usage: " & newline & "/help - Prints all usable Commands" & newline & "/say <text> - Outputs Text in the console" & newline & "/uc <CONFIG> <NewValue> - Update Configuration" & newline
		msgLog.AppendText(usage)
	End Sub

	''' <summary>
	''' The command word is blanked and the remaining words are echoed, each followed by a space, so
	''' the output line starts with a space.
	''' </summary>
	Private Sub Say(ByVal Str As String())
		Str(0) = ""

		For Each s As String In Str
			msgLog.AppendText(s & " ")
		Next
		msgLog.AppendText(Environment.NewLine)
	End Sub

	''' <summary>
	''' Str(1) names the setting and Str(2) holds the new value; any name other than "LoginPort"
	''' prints the usage line.
	''' </summary>
	Private Sub UpdateConfig(ByVal Str As String())
		Str(0) = ""
		Dim ConfigName As String = If(Str.Length > 1, Str(1), "")

		Select Case ConfigName
			Case "LoginPort"
				' Str(2) must parse as an Integer and also convert to True, so for example "0" is
				' rejected, while "8080" is saved, the form is enabled again and its controls are
				' turned back on.
				If Str.Length > 2 AndAlso Integer.TryParse(Str(2), Nothing) AndAlso Str(2) Then
					My.Settings.SrvPort = Str(2)
					My.Settings.Save()
					Me.Enabled = True
					_Reload(True)
					msgLog.AppendText(String.Format("Login Port changed to: {0}{1}", Str(2), Environment.NewLine))
				End If
			Case Else
				msgLog.AppendText("Use: /uc LoginPort <PORT>" & Environment.NewLine)
		End Select
	End Sub
End Class
