Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The client side of LoginServer's ServerListener, with the same framing (Pack.Frame). Its
''' events are raised on the thread that called Connect (the window's), not on its socket thread.
''' </summary>
Public Class UserClient
    Public Event ReadPacket(ByVal sender As UserClient, ByVal data() As Byte)
    Public Event ExceptionThrown(ByVal sender As UserClient, ByVal ex As Exception)

    Private Socket As Socket
    Private Context As SynchronizationContext

    Public ReadOnly Property Connected As Boolean
        Get
            Return Socket IsNot Nothing AndAlso Socket.Connected
        End Get
    End Property

    ''' <summary>A refused connection leaves Connected False.</summary>
    Public Sub Connect(ByVal host As String, ByVal port As Integer)
        ' Handlers are posted to the calling thread's context; where it has none, a plain
        ' SynchronizationContext is used, and that one posts to the thread pool.
        Context = If(SynchronizationContext.Current, New SynchronizationContext())
        Socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            Socket.Connect(host, port)
        Catch ex As SocketException
            ' No reader thread starts then, and a later Send fails on the unconnected socket and
            ' is reported through ExceptionThrown.
            Exit Sub
        End Try
        Dim reader As New Thread(AddressOf Receive) With {.IsBackground = True}
        reader.Start()
    End Sub

    Public Sub Send(ByVal data() As Byte)
        Try
            SyncLock Me
                Socket.Send(Pack.Frame(data))
            End SyncLock
        Catch ex As Exception
            Context.Post(Sub() RaiseEvent ExceptionThrown(Me, ex), Nothing)
        End Try
    End Sub

    Private Sub Receive()
        Try
            Dim reader As New BinaryReader(New NetworkStream(Socket))
            Do
                Dim data() As Byte = Pack.ReadFrame(reader)
                ' A closed stream is turned into an exception, so the single catch both closes the
                ' socket and reports the loss through ExceptionThrown.
                If data Is Nothing Then Throw New EndOfStreamException("The server closed the connection.")
                ' data is declared inside the loop, so each posted lambda keeps its own packet
                ' even while the next read is already under way.
                Context.Post(Sub() RaiseEvent ReadPacket(Me, data), Nothing)
            Loop
        Catch ex As Exception
            Socket.Close()
            Context.Post(Sub() RaiseEvent ExceptionThrown(Me, ex), Nothing)
        End Try
    End Sub
End Class
