Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' A TCP listener. Each accepted connection is a ServerClient, read on a thread of its own; its
''' events are raised on that thread. Packets are framed by Pack.Frame.
''' </summary>
Public Class ServerListener
	Public Event StateChanged(ByVal sender As ServerListener, ByVal listening As Boolean)
	Public Event ExceptionThrown(ByVal sender As ServerListener, ByVal ex As Exception)
	Public Event ClientStateChanged(ByVal sender As ServerListener, ByVal client As ServerClient, ByVal connected As Boolean)
	Public Event ClientReadPacket(ByVal sender As ServerListener, ByVal client As ServerClient, ByVal data() As Byte)
	Public Event ClientExceptionThrown(ByVal sender As ServerListener, ByVal client As ServerClient, ByVal ex As Exception)

	Private Listener As TcpListener
	''' <summary>
	''' Shared by the accept thread, every Serve thread and Disconnect; each of them touches it only
	''' under SyncLock Clients, which also orders Disconnect's clearing of Listener against
	''' AcceptClients adding a client.
	''' </summary>
	Private ReadOnly Clients As New List(Of ServerClient)

	Public ReadOnly Property Listening As Boolean
		Get
			Return Listener IsNot Nothing
		End Get
	End Property

	Public Sub Listen(ByVal port As UShort)
		Try
			Listener = New TcpListener(IPAddress.Any, port)
			Listener.Start()
		Catch ex As SocketException
			Listener = Nothing
			RaiseEvent ExceptionThrown(Me, ex)
			Exit Sub
		End Try
		RaiseEvent StateChanged(Me, True)
		Dim accept As New Thread(AddressOf AcceptClients) With {.IsBackground = True}
		' The thread gets the listener as its own copy, so AcceptClients can later tell whether
		' Disconnect, or a later Listen, has cleared or replaced the field.
		accept.Start(Listener)
	End Sub

	Public Sub Disconnect()
		If Listener Is Nothing Then Exit Sub
		SyncLock Clients
			' Stopping inside the lock means a socket accepted around the stop is either already
			' in Clients and shut down by the loop below, or added afterwards and shut down at
			' once by AcceptClients.
			Listener.Stop()
			Listener = Nothing
			For Each client As ServerClient In Clients
				client.Disconnect()
			Next
		End SyncLock
		RaiseEvent StateChanged(Me, False)
	End Sub

	Private Sub AcceptClients(ByVal state As Object)
		Dim owner As TcpListener = DirectCast(state, TcpListener)
		Try
			Do
				' AcceptSocket throws once the listener is stopped, and that is how this loop
				' ends; the catch then stays silent because Listener is no longer owner.
				Dim client As New ServerClient(owner.AcceptSocket())
				SyncLock Clients
					Clients.Add(client)
					' A client accepted after the stop is still served, so its Serve thread closes
					' the socket and raises both its connected and its disconnected event.
					If Listener IsNot owner Then client.Disconnect()
				End SyncLock
				Dim reader As New Thread(AddressOf Serve) With {.IsBackground = True}
				reader.Start(client)
			Loop
		Catch ex As Exception When Not TypeOf ex Is ThreadAbortException
			If Listener Is owner Then RaiseEvent ExceptionThrown(Me, ex)
		End Try
	End Sub

	Private Sub Serve(ByVal state As Object)
		Dim client As ServerClient = DirectCast(state, ServerClient)
		RaiseEvent ClientStateChanged(Me, client, True)
		Try
			Dim reader As New BinaryReader(New NetworkStream(client.Socket))
			Dim data() As Byte = Pack.ReadFrame(reader)
			While data IsNot Nothing
				' A failing handler is reported and reading goes on; only a read failure or the
				' end of the stream ends this client.
				Try
					RaiseEvent ClientReadPacket(Me, client, data)
				Catch ex As Exception When Not TypeOf ex Is ThreadAbortException
					RaiseEvent ClientExceptionThrown(Me, client, ex)
				End Try
				data = Pack.ReadFrame(reader)
			End While
		Catch ex As Exception When Not TypeOf ex Is ThreadAbortException
			RaiseEvent ClientExceptionThrown(Me, client, ex)
		End Try
		' The socket is closed and the client leaves the list before the disconnected event, so
		' handlers never find it still listed.
		client.Socket.Close()
		SyncLock Clients
			Clients.Remove(client)
		End SyncLock
		RaiseEvent ClientStateChanged(Me, client, False)
	End Sub
End Class

Public Class ServerClient
	Friend ReadOnly Socket As Socket
	Public ReadOnly EndPoint As IPEndPoint
	Public UserState As Object

	Friend Sub New(ByVal socket As Socket)
		Me.Socket = socket
		EndPoint = DirectCast(socket.RemoteEndPoint, IPEndPoint)
	End Sub

	Public Sub Send(ByVal data() As Byte)
		' Locking the socket keeps the frames of concurrent senders from interleaving on the
		' stream.
		SyncLock Socket
			Socket.Send(Pack.Frame(data))
		End SyncLock
	End Sub

	''' <summary>Ends the connection; its reader then raises the disconnect.</summary>
	Public Sub Disconnect()
		Try
			Socket.Shutdown(SocketShutdown.Both)
		Catch ex As SocketException
		Catch ex As ObjectDisposedException
		End Try
	End Sub
End Class
