''' <summary>
''' Drives the running program over HTTP to check the server status answer, the refusal of names
''' that are not server functions, and the appending file writes of the open hub call.
''' </summary>
Public Class ConnectorTests
    <Fact>
    Public Sub StatusAnswersActivityAndFreeInstancesAndOnlyServerFunctionsAreCalled()
        Using lServer As ServerProcess = ServerProcess.Start()
            ' An idle server reports activity 00 and 3 free instances, the limit BExInstances
            ' keeps.
            Dim lState As XmlNode = lServer.CallFunction("<RS_PREC_GET_SERVER_STATUS/>").SelectSingleNode("E_S_STATE")
            Assert.Equal("00", lState("CURRENT_ACTIVITY").InnerText)
            Assert.Equal("3", lState("CURRENT_INSTANCES").InnerText)

            ' A root element that names no abstract server function is answered with 404, which
            ' WebClient raises as a WebException.
            Dim lRefused As WebException = Assert.Throws(Of WebException)(Function() lServer.CallFunction("<DoStop/>"))
            Assert.Equal(HttpStatusCode.NotFound, CType(lRefused.Response, HttpWebResponse).StatusCode)
        End Using
    End Sub

    <Fact>
    Public Sub OpenHubWritesTheLinesAndAppendsOnTheNextCall()
        Dim lFile As String = Path.GetTempFileName()
        ' GetTempFileName creates the file, so it is deleted first to let the first call create
        ' it.
        File.Delete(lFile)
        Dim lCall As String = "<RS_PREC_OPEN_HUB><I_FILENAME>" & lFile & "</I_FILENAME><I_T_DATA>" & _
                              "<RSBO_S_CHARLINE><LINE>first</LINE></RSBO_S_CHARLINE>" & _
                              "<RSBO_S_CHARLINE><LINE>second</LINE></RSBO_S_CHARLINE></I_T_DATA></RS_PREC_OPEN_HUB>"
        Try
            Using lServer As ServerProcess = ServerProcess.Start()
                Assert.Equal("0", lServer.CallFunction(lCall)("E_SUBRC").InnerText)
                Assert.Equal({"first", "second"}, File.ReadAllLines(lFile))
                lServer.CallFunction(lCall)
                Assert.Equal({"first", "second", "first", "second"}, File.ReadAllLines(lFile))
                ' A path that uses an existing file as a folder cannot be opened, so E_SUBRC comes
                ' back non-zero.
                Assert.NotEqual("0", lServer.CallFunction(lCall.Replace(lFile, Path.Combine(lFile, "missing")))("E_SUBRC").InnerText)
            End Using
        Finally
            File.Delete(lFile)
        End Try
    End Sub
End Class
