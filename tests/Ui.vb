Imports System.Reflection
Imports Xunit.Abstractions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("Tests.ByCollectionName", "Tests")>

''' <summary>Runs the collections in the order of their names: the one that needs no server first.</summary>
Public Class ByCollectionName
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(collections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return collections.OrderBy(Function(c) c.DisplayName)
    End Function
End Class

''' <summary>
''' The window thread that the tests share, with its message loop, as the programs have one. The
''' LoginServer panel is loaded on it once (its clean-up thread costs a core).
''' </summary>
Module Ui
    Private Holder As Form
    ''' <summary>The panel's status line when it was loaded.</summary>
    Public LoadedStatus As String

    Sub New()
        ' The client dials this machine's panel.
        AltaRia.My.Settings("ServerIP") = "127.0.0.1"
        Dim ready As New ManualResetEvent(False)
        Dim form As Form = Nothing
        Dim windowThread As New Thread(Sub()
                                           Try
                                               form = New Form()
                                               Dim handle As IntPtr = form.Handle
                                           Finally
                                               ready.Set()
                                           End Try
                                           Application.Run()
                                       End Sub) With {.IsBackground = True}
        windowThread.SetApartmentState(ApartmentState.STA)
        windowThread.Start()
        ready.WaitOne()
        Holder = form
    End Sub

    Function Run(Of T)(f As Func(Of T)) As T
        Return DirectCast(Holder.Invoke(f), T)
    End Function

    Sub Run(a As Action)
        Holder.Invoke(a)
    End Sub

    ''' <summary>Polls the condition on the window thread for up to 20 seconds.</summary>
    Function WaitFor(condition As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 200
            If Run(condition) Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>The LoginServer panel, the program's main form: its default instance, shown.</summary>
    ReadOnly Property Panel As LoginServer.LoginServer
        Get
            Return Run(Function()
                           Dim form As LoginServer.LoginServer = LoginServer.My.Forms.LoginServer
                           If Not form.Visible Then
                               form.Show()
                               LoadedStatus = form.ConnectedLabel.Text
                           End If
                           Return form
                       End Function)
        End Get
    End Property

    Function LogHas(text As String) As Boolean
        Return WaitFor(Function() Panel.msgLog.Text.Contains(text))
    End Function

    ''' <summary>Starts the panel's server on its port (37531, the one the client dials) where it isn't running.</summary>
    Sub StartServer()
        Run(Sub() If Not Panel.ConnectedLabel.Text.StartsWith("Server is") Then Panel.Button1.PerformClick())
    End Sub

    ''' <summary>Waits for a message box, answers it and gives back its text.</summary>
    Function AnswerMessageBox(answer As DialogResult) As String
        Dim box As Form = Nothing
        Assert.True(WaitFor(Function()
                                box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                Return box IsNot Nothing
                            End Function), "no message box")
        Return Run(Function()
                       box.DialogResult = answer
                       Return CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                   End Function)
    End Function

    ''' <summary>Calls a control's protected On... event raiser, as a user's mouse would.</summary>
    Sub Raise(control As Control, name As String, e As EventArgs)
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {e})
    End Sub
End Module
