Imports System.Collections.Concurrent

''' <summary>Logins and password changes against the panel's server and the SQL Server stand-in (tests/accounts.sql).</summary>
<Collection("4 Logins")>
Public Class LoginTests
    ''' <summary>
    ''' The password sent by each login below that should pass the password check.
    ''' </summary>
    Private Const Secret As String = "5eb65d433a752f20d1da4eb86c784c8a"

    ''' <summary>A connection of the client's UserClient and Pack, as frmLogin joins them.</summary>
    Private Class Session
        Private ReadOnly Client As New AltaRia.UserClient()
        ''' <summary>
        ''' Filled by the ReadPacket handler off the test thread; Ask takes the oldest entry, so
        ''' each Ask pairs with the next packet that arrives.
        ''' </summary>
        Private ReadOnly Answers As New BlockingCollection(Of Object())

        Public Sub New()
            StartServer()
            ' Attached before Connect, so a packet arriving right after connecting still reaches
            ' Answers.
            AddHandler Client.ReadPacket, Sub(sender, data) Answers.Add(New AltaRia.Pack().Deserialize(data))
            Client.Connect("127.0.0.1", 37531)
        End Sub

        Public Function Ask(ParamArray values() As Object) As Object()
            Client.Send(New AltaRia.Pack().Serialize(values))
            Dim answer() As Object = Nothing
            ' Waits up to 30 seconds; with no reply, the test fails here instead of going on with
            ' Nothing.
            Assert.True(Answers.TryTake(answer, 30000), "no answer")
            Return answer
        End Function
    End Class

    <Fact>
    Public Sub RightPasswordGetsANewTokenEachTime()
        Dim session As New Session()
        ' Element 0 is the request header (0 for a login), followed by user name and password.
        Dim first() As Object = session.Ask(CByte(0), "alice", Secret)
        Dim second() As Object = session.Ask(CByte(0), "alice", Secret)
        ' Header 1 marks success, with a 32-digit uppercase hex token in element 1 that must
        ' differ between the two logins.
        Assert.Equal(CByte(1), first(0))
        Assert.Matches("^[0-9A-F]{32}$", CStr(first(1)))
        Assert.NotEqual(first(1), second(1))
        Assert.True(LogHas("Token for ""alice"" generated - Token: """ & CStr(first(1)) & """"))
    End Sub

    <Theory>
    <InlineData("nobody", 3, "Invalid Username or Password")>
    <InlineData("dave", 4, "Your Account is currently banned!")>
    <InlineData("eve", 5, "Please Validate your Account!")>
    Public Sub AccountStateAnswers(user As String, header As Byte, message As String)
        ' The whole array is compared, so any extra element in the reply fails the case.
        Assert.Equal(New Object() {header, message}, New Session().Ask(CByte(0), user, Secret))
    End Sub

    <Fact>
    Public Sub ThirdWrongPasswordBansForFifteenSeconds()
        Dim session As New Session()
        For i As Integer = 1 To 3
            Assert.Equal(CByte(3), session.Ask(CByte(0), "carol", "wrong")(0))
        Next
        ' Waits until the ban is written to timeban.txt before trying the right password.
        Assert.True(WaitFor(Function() File.ReadAllText(Path.Combine(Application.StartupPath, "timeban.txt")).Contains("carol*")))
        Dim banned() As Object = New Session().Ask(CByte(0), "carol", Secret)
        Assert.Equal(CByte(2), banned(0))
        ' Element 1 holds the seconds left; the 10 to 15 range allows for time spent waiting
        ' above.
        Assert.InRange(CInt(banned(1)), 10, 15)
    End Sub

    <Fact>
    Public Sub ChangePasswordNeedsTheCurrentOne()
        Dim session As New Session()
        Dim oldPass As String = "de1bf77649e9a0ff6fc959450161fbbb"
        ' Header 6 with this marker asks for a password reset rather than giving a token.
        Assert.Equal(New Object() {CByte(6), "#NeedPWResett#"}, session.Ask(CByte(0), "frank", oldPass))
        ' A change request (header 6) carries user, current password and new password; an unknown
        ' user or a wrong current password gets header 3.
        Assert.Equal(CByte(3), session.Ask(CByte(6), "nobody", oldPass, "x")(0))
        Assert.Equal(CByte(3), session.Ask(CByte(6), "frank", "wrong", "x")(0))
        Assert.Equal(New Object() {CByte(6), "#PassChanged#"}, session.Ask(CByte(6), "frank", oldPass, "newpass"))
        Assert.Equal(CByte(1), session.Ask(CByte(0), "frank", "newpass")(0))
    End Sub
End Class
