' A RichTextBox subclass that tries to load msftedit.dll once per process. When the load succeeds,
' the control's window uses the RICHEDIT50W class and gets an extra extended style bit; otherwise
' it keeps the base control's settings.
Imports System.Runtime.InteropServices

<System.ComponentModel.DesignerCategory("Code")>
Public Class GlasRtb
    Inherits RichTextBox

    <DllImport("kernel32.dll", EntryPoint:="LoadLibrary", SetLastError:=True)>
    Private Shared Function LoadLibrary(ByVal lpFileName As String) As IntPtr
    End Function

    ''' <summary>
    ''' The Shared initializer runs once, when the type is first used. A failed load leaves this
    ''' False, so CreateParams returns the base settings unchanged.
    ''' </summary>
    Private Shared msftEditSuccessfulLoaded As Boolean = LoadLibrary("msftedit.dll") <> IntPtr.Zero

    Public Sub New()
    End Sub

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            If msftEditSuccessfulLoaded Then
                cp.ExStyle = cp.ExStyle Or &H20
                cp.ClassName = "RICHEDIT50W"
            End If
            Return cp
        End Get
    End Property
End Class
