Imports System.IO

''' <summary>
''' The packet format of LoginServer and its client: a count, then each value as a type byte
''' (0 Byte, 1 Integer, 2 String) and its data. Frame and ReadFrame put a length before each
''' packet on the stream.
''' </summary>
Public Class Pack
	Public Function Serialize(ByVal values() As Object) As Byte()
		Using ms As New MemoryStream(), w As New BinaryWriter(ms)
			w.Write(values.Length)
			For Each value As Object In values
				If TypeOf value Is Byte Then
					w.Write(CByte(0))
					w.Write(DirectCast(value, Byte))
				ElseIf TypeOf value Is Integer Then
					w.Write(CByte(1))
					w.Write(DirectCast(value, Integer))
				Else
					w.Write(CByte(2))
					w.Write(DirectCast(value, String))
				End If
			Next
			Return ms.ToArray()
		End Using
	End Function

	Public Function Deserialize(ByVal data() As Byte) As Object()
		Try
			Using r As New BinaryReader(New MemoryStream(data))
				Dim count As Integer = r.ReadInt32()
				If count < 0 OrElse count > data.Length Then Return Nothing
				Dim values(count - 1) As Object
				For i As Integer = 0 To count - 1
					Select Case r.ReadByte()
						Case 0 : values(i) = r.ReadByte()
						Case 1 : values(i) = r.ReadInt32()
						Case 2 : values(i) = r.ReadString()
						Case Else : Return Nothing
					End Select
				Next
				If r.BaseStream.Position <> data.Length Then Return Nothing
				Return values
			End Using
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function Frame(ByVal data() As Byte) As Byte()
		Dim buffer(data.Length + 3) As Byte
		BitConverter.GetBytes(data.Length).CopyTo(buffer, 0)
		data.CopyTo(buffer, 4)
		Return buffer
	End Function

	''' <summary>The next whole packet, or Nothing where the stream ends.</summary>
	Public Shared Function ReadFrame(ByVal r As BinaryReader) As Byte()
		Try
			Dim length As Integer = r.ReadInt32()
			Dim data() As Byte = r.ReadBytes(length)
			If data.Length < length Then Return Nothing
			Return data
		Catch ex As EndOfStreamException
			Return Nothing
		End Try
	End Function
End Class
