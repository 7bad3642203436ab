Imports System.Net.Sockets
Imports Microsoft.Win32

<Collection("2 Panel")>
Public Class LoginServerTests

    <Fact>
    Public Sub PanelOpensNotRunning()
        ' The title starts with a space, kept as it is.
        Assert.Equal(" Lorlato's Rebirth Server Panel", Run(Function() Panel.Text))
        Assert.Equal("Server not Running", LoadedStatus)
    End Sub

    <Fact>
    Public Sub StartServerListensAndStopServerDropsClients()
        ' Stopping first makes the test start from a stopped server, whatever ran before.
        Run(Sub() Panel.Button2.PerformClick())
        Run(Sub() Panel.Button1.PerformClick())
        Assert.True(LogHas("Server Started"))
        Assert.Equal("Server is Running on Port: 37531", Run(Function() Panel.ConnectedLabel.Text))
        Run(Sub() Panel.Button1.PerformClick())
        ' A second start keeps the running server and only changes the label.
        Assert.Equal("Server is already running on Port: 37531", Run(Function() Panel.ConnectedLabel.Text))

        Using client As New TcpClient("127.0.0.1", 37531)
            Run(Sub() Panel.Button2.PerformClick())
            ' Read returning 0 means the server ended the connection when it stopped.
            Assert.Equal(0, client.GetStream().Read(New Byte(0) {}, 0, 1))
        End Using
        Assert.True(LogHas("Server Stopped"))
        Assert.Equal("Server not Running", Run(Function() Panel.ConnectedLabel.Text))
        ' Nothing listens on the port any more, so the connection is refused.
        Assert.Throws(Of SocketException)(Sub() Call New TcpClient("127.0.0.1", 37531).Close())
    End Sub

    <Fact>
    Public Sub ClientsAreLoggedWithTheirAddress()
        StartServer()
        Dim address As String
        Using client As New TcpClient("127.0.0.1", 37531)
            ' The client's local end point is the remote end point that the server sees and logs.
            address = client.Client.LocalEndPoint.ToString()
            Assert.True(LogHas("Client with IP [" & address & "] connected!"))
        End Using
        Assert.True(LogHas("Client with IP [" & address & "] disconnected!"))
    End Sub

    <Fact>
    Public Sub ClientExceptionIsLogged()
        StartServer()
        Using client As New TcpClient("127.0.0.1", 37531)
            ' A well-formed packet of a Byte, an Integer and a String whose handling must throw
            ' InvalidCastException; Serve reports the handler's failure and keeps the connection
            ' open.
            Dim data() As Byte = LoginServer.Pack.Frame(New LoginServer.Pack().Serialize({CByte(0), 42, "x"}))
            client.GetStream().Write(data, 0, data.Length)
            Assert.True(LogHas("] got an Exception: System.InvalidCastException"))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownPacketBansTheSender()
        StartServer()
        Dim rules As String = "SYSTEM\CurrentControlSet\services\SharedAccess\Parameters\FirewallPolicy\FirewallRules"
        Dim cportsLog As String = Path.Combine(Application.StartupPath, "cports.log")
        File.Delete(cportsLog)
        Dim before As Integer = Registry.LocalMachine.OpenSubKey(rules).GetValueNames().Length
        For Each attempt As Integer In {1, 2}
            Using client As New TcpClient("127.0.0.1", 37531)
                Dim data() As Byte = LoginServer.Pack.Frame(New LoginServer.Pack().Serialize({CByte(7)}))
                client.GetStream().Write(data, 0, data.Length)
                Assert.Equal(0, client.GetStream().Read(New Byte(0) {}, 0, 1))
            End Using
            ' Still just one more rule after the second attempt: the ban adds its firewall rule
            ' once, while cports.log gains a line on each attempt.
            Assert.Equal(before + 1, Registry.LocalMachine.OpenSubKey(rules).GetValueNames().Length)
            Assert.True(WaitFor(Function() File.Exists(cportsLog) AndAlso File.ReadAllLines(cportsLog).Length = attempt))
        Next
        Dim rule As String = Registry.LocalMachine.OpenSubKey(rules).GetValueNames().First(Function(n) n.StartsWith("LOGINSERVERBAN_127.0.0.1#"))
        Assert.StartsWith("v2.10|Action=Block|Active=TRUE|Dir=In|RA4=127.0.0.1|", CStr(Registry.LocalMachine.OpenSubKey(rules).GetValue(rule)))
        Assert.All(File.ReadAllLines(cportsLog), Sub(line) Assert.Equal("/close * * 127.0.0.1 *", line))
    End Sub

    ''' <summary>Enters a command as the user does, by Enter or by Send, and gives back what the log gained.</summary>
    Private Function Command(text As String, byEnter As Boolean) As String
        Return Run(Function()
                       ' The log's length is taken first, so only the text this command adds is
                       ' given back.
                       Dim start As Integer = Panel.msgLog.TextLength
                       Panel.TextBox1.Text = text
                       If byEnter Then Raise(Panel.TextBox1, "OnKeyDown", New KeyEventArgs(Keys.Enter)) Else Panel.Button3.PerformClick()
                       Assert.Equal("", Panel.TextBox1.Text)
                       Return Panel.msgLog.Text.Substring(start)
                   End Function)
    End Function

    <Fact>
    Public Sub Commands()
        Assert.StartsWith("Usage: " & Environment.NewLine & "/help - Prints all usable Commands", Command("/help", True))
        Assert.Equal(" hello world " & Environment.NewLine, Command("/say hello world", False))
        ' A port change is stored in My.Settings.SrvPort and set back to 37531 right after, as the
        ' other tests connect there.
        Assert.Equal("Login Port changed to: 37532" & Environment.NewLine, Command("/uc LoginPort 37532", True))
        Assert.Equal(37532, LoginServer.My.Settings.SrvPort)
        Command("/uc LoginPort 37531", True)
        Assert.Equal("Use: /uc LoginPort <PORT>" & Environment.NewLine, Command("/uc Other 1", True))
        Assert.Equal("Use: /uc LoginPort <PORT>" & Environment.NewLine, Command("/uc", True))
        ' A port that is not a number writes nothing and leaves the setting as it was.
        Assert.Equal("", Command("/uc LoginPort abc", True))
        Assert.Equal(37531, LoginServer.My.Settings.SrvPort)
        Assert.StartsWith("Command not found", Command("/nothing", False))
    End Sub

    <Fact>
    Public Sub SettingsWindowSavesAndGivesThePanelBack()
        Dim window As LoginServer.Settings = Run(Function()
                                                      Raise(Panel.Panel1, "OnClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                                                      Return LoginServer.My.Forms.Settings
                                                  End Function)
        ' Opening Settings disables the panel, its Start button and dragging; closing Settings
        ' must give all three back.
        Assert.False(Run(Function() Panel.Enabled OrElse Panel.Button1.Enabled OrElse Panel.Moveable))
        Assert.True(Run(Function() window.Visible))
        Assert.Equal("37531", Run(Function() window.txtSrvPort.Text))
        Run(Sub()
                window.txtDB.Text = "logindb"
                window.btnSave.PerformClick()
                window.Close()
            End Sub)
        Assert.Equal("logindb", LoginServer.My.Settings.DB)
        Assert.True(Run(Function() Panel.Enabled AndAlso Panel.Button1.Enabled AndAlso Panel.Moveable))
    End Sub
End Class

Public Class PackTests

    <Fact>
    Public Sub RoundTripKeepsValuesAndTypes()
        ' Values serialized by AltaRia's Pack must come back from LoginServer's Pack with the same
        ' values and types, so both copies must keep one format.
        Dim values() As Object = New LoginServer.Pack().Deserialize(New AltaRia.Pack().Serialize({CByte(6), "alice", 15, ""}))
        Assert.Equal(New Object() {CByte(6), "alice", 15, ""}, values)
    End Sub

    ''' <summary>
    ''' Each row fails in its own way: no count; a cut count; type 9; a string claiming 5 bytes with
    ''' 1 left; a byte left over after the last value; a count of 2147483647, over the data length.
    ''' </summary>
    <Theory>
    <InlineData(New Byte() {})>
    <InlineData(New Byte() {1, 0, 0})>
    <InlineData(New Byte() {1, 0, 0, 0, 9, 1})>
    <InlineData(New Byte() {1, 0, 0, 0, 2, 5, 65})>
    <InlineData(New Byte() {1, 0, 0, 0, 0, 1, 0})>
    <InlineData(New Byte() {255, 255, 255, 127})>
    Public Sub BadBytesGiveNothing(data() As Byte)
        Assert.Null(New LoginServer.Pack().Deserialize(data))
    End Sub
End Class
