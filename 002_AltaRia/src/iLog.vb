''' <summary>
''' Appends one timestamped line per call to a daily text file in a LogFiles folder beside the
''' executable, and the log level picks both the line's tag and the file name. _Log formats the
''' message with String.Format and creates the folder if it is missing. It then opens, writes and
''' closes the file on every call, so no writer is held between calls.
''' </summary>
Module iLog
    Enum LogLevel
        Info = 0
        Log = 1
        Erro = 2
        UserReports = 3
    End Enum
    ''' <summary>
    ''' args fill the placeholders in msg, and a brace in msg that has no matching argument makes
    ''' String.Format throw before any file is touched.
    ''' </summary>
    Sub _Log(ByVal LogLevel As LogLevel, ByVal msg As String, ByVal ParamArray args As Object())
        Dim msgFull As String
        Dim sw As System.IO.StreamWriter
        Dim Pfad As System.String
        Select Case LogLevel
            Case LogLevel.Info
                msgFull = "[Info] " & vbTab & Date.Now.ToString("HH:mm:ss") & " : " & String.Format(msg, args)
                ' Because the file name holds the date as ddMMyyyy, each day starts a new file.
                Pfad = System.Windows.Forms.Application.StartupPath & "\LogFiles\InfoLog_" & Date.Now.ToString("ddMMyyyy") & ".txt"
            Case LogLevel.Log
                msgFull = "[Log] " & vbTab & Date.Now.ToString("HH:mm:ss") & " : " & String.Format(msg, args)
                Pfad = System.Windows.Forms.Application.StartupPath & "\LogFiles\UserLog_" & Date.Now.ToString("ddMMyyyy") & ".txt"
            Case LogLevel.Erro
                msgFull = "[Error] " & vbTab & Date.Now.ToString("HH:mm:ss") & " : " & String.Format(msg, args)
                Pfad = System.Windows.Forms.Application.StartupPath & "\LogFiles\ErrorLog_" & Date.Now.ToString("ddMMyyyy") & ".txt"
            Case LogLevel.UserReports
                msgFull = "[UserReport] " & vbTab & Date.Now.ToString("HH:mm:ss") & " : " & String.Format(msg, args)
                Pfad = System.Windows.Forms.Application.StartupPath & "\LogFiles\UserReports_" & Date.Now.ToString("ddMMyyyy") & ".txt"
            ' Only a LogLevel cast from an integer outside 0 to 3 reaches this branch.
            Case Else
                msgFull = "[TRAMA] " & vbTab & Date.Now.ToString("HH:mm:ss") & " : " & String.Format(msg, args)
                Pfad = System.Windows.Forms.Application.StartupPath & "\LogFiles\TRAMALog_" & Date.Now.ToString("ddMMyyyy") & ".txt"
        End Select
        If Not System.IO.Directory.Exists(System.Windows.Forms.Application.StartupPath & "\LogFiles\") Then
            System.IO.Directory.CreateDirectory(System.Windows.Forms.Application.StartupPath & "\LogFiles\")
        End If
        If System.IO.File.Exists(Pfad) Then
            sw = New System.IO.StreamWriter(Pfad, True)
        Else
            sw = New System.IO.StreamWriter(Pfad, False)
        End If

        sw.WriteLine(msgFull)
        sw.Close()
    End Sub
End Module
