''' <summary>
''' Checks that the log collects each call's trace line until RS_PREC_INITIALIZE_LOG clears it, and
''' that a remote clear empties the shared trace buffer.
''' </summary>
Public Class LogTests
    <Fact>
    Public Sub LogHoldsTheCallsUntilItIsInitialized()
        Const cLog As String = "<RS_PREC_GET_CURRENT_LOG/>"
        Const cRefusal As String = "You can't stop me now"
        Using lServer As ServerProcess = ServerProcess.Start()
            lServer.CallFunction("<RS_PREC_GET_SERVER_STATUS/>")
            Assert.Contains("RS_PREC_GET_SERVER_STATUS invoked.", lServer.CallFunction(cLog)("E_LOG").InnerText)

            ' The stop request does not stop the server; it only leaves its refusal in the log.
            lServer.CallFunction("<RS_PREC_STOP_RFC_SERVER/>")
            Assert.Contains(cRefusal, lServer.CallFunction(cLog)("E_LOG").InnerText)

            ' The log is initialized with X in BOOL, and the earlier lines are gone afterwards.
            Assert.Equal("X", lServer.CallFunction("<RS_PREC_INITIALIZE_LOG/>").SelectSingleNode("E_SUBRC/BOOL").InnerText)
            Dim lLog As String = lServer.CallFunction(cLog)("E_LOG").InnerText
            Assert.DoesNotContain("RS_PREC_GET_SERVER_STATUS invoked.", lLog)
            Assert.DoesNotContain(cRefusal, lLog)
        End Using
    End Sub

    <Fact>
    Public Sub RemoteClearTraceEmptiesTheLog()
        BExTrace.WriteLine("a line")
        ' This runs inside the test process, so it empties that process's BExTrace buffer.
        Call New RemoteTraceIPC().clearTrace()
        Assert.Equal("", BExTrace.TraceString)
    End Sub
End Class
