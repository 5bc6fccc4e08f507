''' <summary>
''' Types commands into the program's console and checks the confirmation printed for each. It also
''' checks that Pause holds HTTP calls until Continue, that Stop refuses them until Start, and that
''' a start without arguments reports the missing switch.
''' </summary>
Public Class ConsoleTests
    <Fact>
    Public Sub EachCommandIsConfirmedAndExitEndsTheProgram()
        Using lServer As ServerProcess = ServerProcess.Start()
            ' The order matters: Clear stops and removes the servers, and Exit must come last
            ' because it ends the process.
            For Each lCommand As String() In {New String() {"Pause", "paused."}, New String() {"Continue", "resumed."}, _
                                               New String() {"Stop", "stopped."}, New String() {"Start", "started."}, _
                                               New String() {"Clear", "stopped and removed."}, _
                                               New String() {"Exit", "stopped and program exits."}}
                lServer.Send(lCommand(0))
                lServer.WaitFor("All BExPreCalcRFCServerImpl instances " & lCommand(1))
            Next
            Assert.True(lServer.HasExited(10000))
        End Using

        ' With no arguments, the server cannot build its prefix from the -a switch, so the program
        ' prints the error and waits for RETURN.
        Using lServer As New ServerProcess()
            lServer.WaitFor("Missing argument -a")
            lServer.WaitFor("Hit RETURN to exit!")
            lServer.Send("")
            Assert.True(lServer.HasExited(10000))
        End Using
    End Sub

    <Fact>
    Public Sub PauseHoldsCallsUntilContinueAndStopRefusesThemUntilStart()
        Const cStatus As String = "<RS_PREC_GET_SERVER_STATUS/>"
        Using lServer As ServerProcess = ServerProcess.Start()
            lServer.Send("Pause")
            lServer.WaitFor("paused.")
            ' While paused, a server thread has taken the call but waits on Running, so the HTTP
            ' request stays open instead of failing.
            Dim lHeld As Task(Of XmlElement) = Task.Run(Function() lServer.CallFunction(cStatus))
            Assert.False(lHeld.Wait(1500))
            lServer.Send("Continue")
            Assert.True(lHeld.Wait(10000))
            Assert.Equal("00", lHeld.Result.SelectSingleNode("E_S_STATE/CURRENT_ACTIVITY").InnerText)

            ' Stop closes the listener, so the next call cannot connect and WebClient raises a
            ' WebException; Start opens it again.
            lServer.Send("Stop")
            lServer.WaitFor("instances stopped.")
            Assert.Throws(Of WebException)(Function() lServer.CallFunction(cStatus))
            lServer.Send("Start")
            lServer.WaitFor("instances started.")
            Assert.Equal("00", lServer.CallFunction(cStatus).SelectSingleNode("E_S_STATE/CURRENT_ACTIVITY").InnerText)
        End Using
    End Sub
End Class
