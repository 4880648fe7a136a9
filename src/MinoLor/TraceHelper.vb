''' <summary>
''' Writes timestamped lines to Trace at a given indent level; the exception variant adds the stack
''' trace and the inner exception's message one level deeper, and each call resets the indent.
''' </summary>
Public Class TraceHelper

    Public Shared Sub WriteTrace(message As String, Optional indentLevel As Integer = 0)
        Trace.IndentLevel = indentLevel
        Trace.WriteLine(Now & ": " & message)
    End Sub

    Public Shared Sub WriteTraceException(ex As Exception, Optional indentLevel As Integer = 0)
        Trace.IndentLevel = indentLevel
        Trace.WriteLine(Now & ": " & ex.Message & vbNewLine & ex.StackTrace)
        If ex.InnerException IsNot Nothing Then
            Trace.IndentLevel += 1
            Trace.WriteLine(ex.InnerException.Message)
        End If
    End Sub

End Class
