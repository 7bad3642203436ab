Imports System.Security.Cryptography

Public Class User
	Public Auth As Boolean = False
	Public sIP As String = ""
	Public nEMID As Integer = 0
	Public TimeBannCnt As Integer = 0

	''' <summary>
	''' Sixteen random bytes become 32 upper-case hex digits: BitConverter.ToString writes two per
	''' byte, separated by dashes that are then removed.
	''' </summary>
	Public Function _GenerateToken() As String
		Dim bytes(15) As Byte
		Using rng As New RNGCryptoServiceProvider()
			rng.GetBytes(bytes)
		End Using
		Return BitConverter.ToString(bytes).Replace("-", "")
	End Function
End Class
