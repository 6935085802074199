' Writes the exceptions that the void steps catch to ErrorLog.txt in the program's folder.
Public Class clsErrorLog

    Public Sub errLog(ByVal ex As Exception, ByVal psRemark As String)

        IO.File.AppendAllText(IO.Path.Combine(AppContext.BaseDirectory, "ErrorLog.txt") _
            , Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & psRemark & vbCrLf & ex.ToString & vbCrLf)

    End Sub

End Class
