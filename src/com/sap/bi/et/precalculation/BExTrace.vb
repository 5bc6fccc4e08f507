Namespace com.sap.bi.et.precalculation
''' <summary>
''' The server's trace, held in memory for RS_PREC_GET_CURRENT_LOG and written to the trace listeners
''' and the console.
''' </summary>
Public Class BExTrace
    Private Shared ReadOnly psLock As New Object
    Private Shared ReadOnly psTrace As New StringBuilder

    ''' <summary>
    ''' The lines written since the trace was last cleared.
    ''' </summary>
    Public Shared ReadOnly Property TraceString() As String
        Get
            SyncLock psLock
                Return psTrace.ToString()
            End SyncLock
        End Get
    End Property

    Public Shared Sub WriteLine(ByVal iMessage As String)
        Dim lLine As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & iMessage
        SyncLock psLock
            psTrace.AppendLine(lLine)
        End SyncLock
        Trace.WriteLine(lLine)
        Console.WriteLine(lLine)
    End Sub

    Public Shared Sub WriteLine(ByVal iException As Exception)
        WriteLine(iException.ToString())
    End Sub

    Public Shared Sub ClearTraceString()
        SyncLock psLock
            psTrace.Length = 0
        End SyncLock
    End Sub
End Class
End Namespace
