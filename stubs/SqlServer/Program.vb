' Stand-in for Microsoft SQL Server, which can't be had here: it speaks the part of TDS that
' Mono's SqlClient uses for LoginServer's calls (PRELOGIN without encryption, LOGIN7, RPC
' sp_executesql with NVARCHAR parameters) and hands each statement to an in-memory SQLite
' database. Any login is accepted. Usage: SqlServer [--port N] file.sql ... (port 1433 unless told).
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program
    Private ReadOnly Db As New SqliteConnection("Data Source=:memory:")
    Private ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(args As String())
        Dim port As Integer = 1433
        Db.Open()
        For i As Integer = 0 To args.Length - 1
            If args(i) = "--port" Then
                i += 1
                port = CInt(args(i))
            Else
                Using cmd As New SqliteCommand(File.ReadAllText(args(i)), Db)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        Next
        Dim listener As TcpListener = TcpListener.Create(port)
        listener.Start()
        Console.WriteLine("SqlServer stand-in listening on port {0}", port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim reader As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            reader.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message() As Byte = ReadMessage(stream, type)
                    If message Is Nothing Then Exit Do
                    Dim reply As New MemoryStream()
                    Dim w As New BinaryWriter(reply)
                    Select Case type
                        Case &H12 ' PRELOGIN: VERSION, ENCRYPTION (not supported), INSTOPT, MARS
                            w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                                                15, 0, 0, 0, 0, 0, 2, 0, 0})
                        Case &H10 ' LOGIN7
                            WriteLoginAck(w)
                        Case &H3 ' RPC
                            Execute(message, w)
                        Case Else
                            ' Any other message type, a plain SQL batch among them, gets no reply
                            ' at all here, so its sender keeps waiting; SQL Server answers such
                            ' messages.
                            Continue Do
                    End Select
                    SendMessage(stream, reply.ToArray())
                Loop
            Catch ex As Exception
            End Try
        End Using
    End Sub

    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header) Then Return Nothing
            type = header(0)
            Dim payload((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadFully(stream, payload) Then Return Nothing
            message.Write(payload, 0, payload.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFully(stream As Stream, buffer() As Byte) As Boolean
        Dim done As Integer = 0
        While done < buffer.Length
            Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ''' <summary>Sends a tabular result, in packets of at most 4096 bytes.</summary>
    Private Sub SendMessage(stream As Stream, message() As Byte)
        Dim offset As Integer = 0
        Dim id As Byte = 1
        Do
            ' Packets are cut at 4096 bytes whatever packet size the client asked for in LOGIN7,
            ' while SQL Server sends packets of the negotiated size.
            Dim size As Integer = Math.Min(4088, message.Length - offset)
            Dim last As Boolean = offset + size = message.Length
            stream.Write(New Byte() {4, If(last, CByte(1), CByte(0)), CByte((size + 8) >> 8), CByte((size + 8) And 255), 0, 0, id, 0}, 0, 8)
            stream.Write(message, offset, size)
            offset += size
            id = CByte((id + 1) And 255)
            If last Then Exit Do
        Loop
    End Sub

    Private Sub WriteLoginAck(w As BinaryWriter)
        WriteToken(w, &HE3, Sub(t)
                                t.Write(CByte(1))
                                WriteBVarChar(t, "master")
                                WriteBVarChar(t, "")
                            End Sub)
        WriteToken(w, &HE3, Sub(t)
                                t.Write(New Byte() {7, 5})
                                t.Write(Collation)
                                t.Write(CByte(0))
                            End Sub)
        WriteToken(w, &HAD, Sub(t)
                                t.Write(New Byte() {1, &H74, 0, 0, 4})
                                WriteBVarChar(t, "SqlServer stand-in")
                                t.Write(New Byte() {15, 0, 0, 0})
                            End Sub)
        WriteDone(w, 0, 0)
    End Sub

    ''' <summary>Runs an sp_executesql call: its statement, then its named NVARCHAR parameters.</summary>
    Private Sub Execute(message() As Byte, w As BinaryWriter)
        Try
            Dim r As New BinaryReader(New MemoryStream(message))
            r.BaseStream.Position = r.ReadUInt32() ' ALL_HEADERS
            If r.ReadUInt16() <> &HFFFF OrElse r.ReadUInt16() <> 10 Then Throw New NotSupportedException("Only sp_executesql is supported.")
            r.ReadUInt16()
            Dim names As New List(Of String)
            Dim values As New List(Of Object)
            While r.BaseStream.Position < message.Length
                names.Add(Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2)))
                r.ReadByte()
                If r.ReadByte() <> &HE7 Then Throw New NotSupportedException("Only NVARCHAR parameters are supported.")
                r.ReadBytes(7)
                Dim length As UShort = r.ReadUInt16()
                values.Add(If(length = &HFFFF, CObj(DBNull.Value), Encoding.Unicode.GetString(r.ReadBytes(length))))
            End While
            SyncLock Db
                ' The statement runs as SQLite SQL, so T-SQL that SQLite lacks fails here with an
                ' error token where SQL Server would run it.
                Using cmd As New SqliteCommand(CStr(values(0)), Db)
                    ' The first two values, the statement and its parameter declaration, are
                    ' skipped; the declaration is never checked against the parameters, as SQL
                    ' Server does.
                    For i As Integer = 2 To names.Count - 1
                        cmd.Parameters.AddWithValue(names(i), values(i))
                    Next
                    Using reader As SqliteDataReader = cmd.ExecuteReader()
                        WriteResult(reader, w)
                    End Using
                End Using
            End SyncLock
        Catch ex As Exception When TypeOf ex Is SqliteException OrElse TypeOf ex Is NotSupportedException
            w.BaseStream.SetLength(0)
            ' Every failure carries the same fixed error number and class, whatever SQLite
            ' reported; SQL Server sends the number of the actual error.
            WriteToken(w, &HAA, Sub(t)
                                    t.Write(50000)
                                    t.Write(New Byte() {1, 16})
                                    t.Write(CUShort(ex.Message.Length))
                                    t.Write(Encoding.Unicode.GetBytes(ex.Message))
                                    WriteBVarChar(t, "SqlServer")
                                    WriteBVarChar(t, "")
                                    t.Write(1)
                                End Sub)
            WriteDone(w, 2, 0)
        End Try
    End Sub

    ''' <summary>COLMETADATA and ROWs for a query (INT columns as BIGINT, others as NVARCHAR), then DONE with the count.</summary>
    Private Sub WriteResult(reader As SqliteDataReader, w As BinaryWriter)
        Dim count As Long = 0
        If reader.FieldCount > 0 Then
            Dim isInt(reader.FieldCount - 1) As Boolean
            w.Write(CByte(&H81))
            w.Write(CUShort(reader.FieldCount))
            For i As Integer = 0 To reader.FieldCount - 1
                isInt(i) = reader.GetDataTypeName(i).ToUpperInvariant().Contains("INT")
                w.Write(0)
                w.Write(CUShort(1))
                If isInt(i) Then
                    w.Write(New Byte() {&H26, 8})
                Else
                    w.Write(CByte(&HE7))
                    w.Write(CUShort(8000))
                    w.Write(Collation)
                End If
                WriteBVarChar(w, reader.GetName(i))
            Next
            While reader.Read()
                count += 1
                w.Write(CByte(&HD1))
                For i As Integer = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) Then
                        If isInt(i) Then w.Write(CByte(0)) Else w.Write(CUShort(&HFFFF))
                    ElseIf isInt(i) Then
                        w.Write(CByte(8))
                        w.Write(reader.GetInt64(i))
                    Else
                        Dim bytes() As Byte = Encoding.Unicode.GetBytes(reader.GetString(i))
                        w.Write(CUShort(bytes.Length))
                        w.Write(bytes)
                    End If
                Next
            End While
        Else
            count = reader.RecordsAffected
        End If
        WriteDone(w, &H10, count)
    End Sub

    Private Sub WriteToken(w As BinaryWriter, token As Byte, body As Action(Of BinaryWriter))
        Dim data As New MemoryStream()
        body(New BinaryWriter(data))
        w.Write(token)
        w.Write(CUShort(data.Length))
        w.Write(data.ToArray())
    End Sub

    Private Sub WriteBVarChar(w As BinaryWriter, s As String)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub WriteDone(w As BinaryWriter, status As UShort, count As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(count)
    End Sub
End Module
