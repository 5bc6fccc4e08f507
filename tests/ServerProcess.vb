''' <summary>
''' The built program started as a user starts it, with its console redirected, and called over HTTP.
''' </summary>
Public Class ServerProcess
    Implements IDisposable

    ''' <summary>
    ''' The program prints this once it takes calls; Start waits for it.
    ''' </summary>
    Public Const Prompt As String = "To stop BExPreCalcRFCServerImpl, please enter Stop!"
    Private ReadOnly pProcess As New Process
    ''' <summary>
    ''' Output lines arrive on the event's own thread, so every access locks this buffer.
    ''' </summary>
    Private ReadOnly pOutput As New StringBuilder
    Public Url As String

    Public Sub New(ByVal ParamArray iArgs As String())
        pProcess.StartInfo.FileName = "mono"
        pProcess.StartInfo.Arguments = """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App.exe") & """ " & String.Join(" ", iArgs)
        pProcess.StartInfo.UseShellExecute = False
        pProcess.StartInfo.RedirectStandardInput = True
        pProcess.StartInfo.RedirectStandardOutput = True
        ' At the end of the stream e.Data is Nothing, which adds an empty line.
        AddHandler pProcess.OutputDataReceived, Sub(sender, e)
                                                    SyncLock pOutput
                                                        pOutput.AppendLine(e.Data)
                                                    End SyncLock
                                                End Sub
        pProcess.Start()
        pProcess.BeginOutputReadLine()
    End Sub

    ''' <summary>
    ''' The program listening on a free port of localhost, its prompt printed.
    ''' </summary>
    Public Shared Function Start() As ServerProcess
        ' Port 0 lets the system pick a free loopback port; it is released again so the program
        ' can listen on it.
        Dim lFree As New Sockets.TcpListener(IPAddress.Loopback, 0)
        lFree.Start()
        Dim lPort As Integer = CType(lFree.LocalEndpoint, IPEndPoint).Port
        lFree.Stop()
        Dim lServer As New ServerProcess("-aBEXPREC", "-glocalhost", "-x" & lPort)
        lServer.Url = "http://localhost:" & lPort & "/BEXPREC/"
        lServer.WaitFor(Prompt)
        Return lServer
    End Function

    Public Sub Send(ByVal iLine As String)
        pProcess.StandardInput.WriteLine(iLine)
        pProcess.StandardInput.Flush()
    End Sub

    ''' <summary>
    ''' The text is searched in all output so far, so a line printed before the call also matches.
    ''' Polling runs every 50 ms for up to 30 seconds, then throws with the whole output.
    ''' </summary>
    Public Sub WaitFor(ByVal iText As String)
        Dim lUntil As DateTime = DateTime.Now.AddSeconds(30)
        Do
            SyncLock pOutput
                If pOutput.ToString().Contains(iText) Then Return
            End SyncLock
            Threading.Thread.Sleep(50)
        Loop While DateTime.Now < lUntil
        Throw New TimeoutException("The program did not print '" & iText & "':" & vbLf & pOutput.ToString())
    End Sub

    Public Function HasExited(ByVal iMilliseconds As Integer) As Boolean
        Return pProcess.WaitForExit(iMilliseconds)
    End Function

    ''' <summary>
    ''' Posts a function call and answers the function's element of the reply.
    ''' </summary>
    Public Function CallFunction(ByVal iBody As String) As XmlElement
        ' Proxy is set to Nothing so that calls to localhost are not sent through a system proxy.
        Using lClient As New WebClient
            lClient.Proxy = Nothing
            Dim lAnswer As New XmlDocument
            ' UploadString sends a POST, and any error status makes it throw a WebException.
            lAnswer.LoadXml(lClient.UploadString(Url, iBody))
            Return lAnswer.DocumentElement
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is asked to exit, ignoring an IOException when its input is already closed,
        ' and is killed if it is still running after 10 seconds.
        If Not pProcess.HasExited Then
            Try
                Send("Exit")
            Catch ex As IOException
            End Try
            If Not pProcess.WaitForExit(10000) Then pProcess.Kill()
        End If
        pProcess.Dispose()
    End Sub
End Class
