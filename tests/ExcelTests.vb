''' <summary>
''' Launches sessions and precalculates a workbook over HTTP. It checks the returned rows, the
''' message types and texts, and the status string before and after each step, including what
''' happens when every instance is taken or the session is unknown.
''' </summary>
Public Class ExcelTests
    ''' <summary>
    ''' Only SESSIONID is sent; the other parameters are omitted from the call.
    ''' </summary>
    Private Shared Function Launch(ByVal iServer As ServerProcess, ByVal iSession As String) As XmlNodeList
        Return iServer.CallFunction("<RS_PREC_LAUNCH_EXCEL><SESSIONID>" & iSession & "</SESSIONID></RS_PREC_LAUNCH_EXCEL>") _
                      .SelectNodes("E_T_MESSAGE/BICS_PROV_MESSAGE")
    End Function

    ''' <summary>
    ''' The ?. operator yields Nothing for a message that lacks MSGV1 or MSGV2, and appending
    ''' Nothing adds no text.
    ''' </summary>
    Private Shared Function Text(ByVal iMessages As XmlNodeList) As String
        Dim lText As New StringBuilder
        For Each lMessage As XmlNode In iMessages
            lText.Append(lMessage.SelectSingleNode("MSGV1")?.InnerText).Append(lMessage.SelectSingleNode("MSGV2")?.InnerText)
        Next
        Return lText.ToString()
    End Function

    ''' <summary>
    ''' The status is activity/free instances; for example, one launched session gives "01/2".
    ''' </summary>
    Private Shared Function Status(ByVal iServer As ServerProcess) As String
        Dim lState As XmlNode = iServer.CallFunction("<RS_PREC_GET_SERVER_STATUS/>").SelectSingleNode("E_S_STATE")
        Return lState("CURRENT_ACTIVITY").InnerText & "/" & lState("CURRENT_INSTANCES").InnerText
    End Function

    <Fact>
    Public Sub LaunchThenPrecalculateAnswersTheWorkbookAndFreesTheInstance()
        ' The fixed seed 7 makes the workbook bytes the same on every run.
        Dim lWorkbook(5999) As Byte
        Call New Random(7).NextBytes(lWorkbook)
        Dim lRows As New StringBuilder
        ' A step of 2886 gives row starts 0, 2886 and 5772. The last row copies Math.Min(2886,
        ' 228) = 228 bytes, and the rest of it stays zero, so every row is 2886 bytes long.
        For lStart As Integer = 0 To 5999 Step 2886
            Dim lRow(2885) As Byte
            Array.Copy(lWorkbook, lStart, lRow, 0, Math.Min(2886, 6000 - lStart))
            lRows.Append("<RSRWBSTORE><CLUSTD>" & Convert.ToBase64String(lRow) & "</CLUSTD></RSRWBSTORE>")
        Next
        Using lServer As ServerProcess = ServerProcess.Start()
            Dim lLaunched As XmlNodeList = Launch(lServer, "WB1")
            Assert.Equal("S", lLaunched(lLaunched.Count - 1)("MSGTY").InnerText)
            Assert.EndsWith("Connection passed", Text(lLaunched))
            ' The launched session holds one of the three instances: busy (01), with 2 free.
            Assert.Equal("01/2", Status(lServer))

            Dim lAnswer As XmlElement = lServer.CallFunction( _
                "<RS_PREC_PRECALCULATE><I_SESSIONID>WB1</I_SESSIONID><I_VARIANT>V1</I_VARIANT>" & _
                "<C_T_BIN_FILE>" & lRows.ToString() & "</C_T_BIN_FILE>" & _
                "<I_T_VAR><RRX_VAR><VNAM>YEAR</VNAM><LOW>2026</LOW></RRX_VAR></I_T_VAR><I_T_WORKBOOKPROPERTIES>" & _
                "<RRX_S_W3QUERY><NAME>FILE_SIZE</NAME><VALUE>6000</VALUE></RRX_S_W3QUERY></I_T_WORKBOOKPROPERTIES></RS_PREC_PRECALCULATE>")
            Dim lAnswered As New List(Of Byte)
            For Each lRow As XmlNode In lAnswer.SelectNodes("C_T_BIN_FILE/RSRWBSTORE/CLUSTD")
                ' The answer uses full 2886-byte rows as well, so only the first FILE_SIZE_NEW
                ' bytes are compared and any padding is dropped.
                Assert.Equal(2886, Convert.FromBase64String(lRow.InnerText).Length)
                lAnswered.AddRange(Convert.FromBase64String(lRow.InnerText))
            Next
            Dim lSizeNew As Integer = CInt(lAnswer.SelectSingleNode("I_T_WORKBOOKPROPERTIES/RRX_S_W3QUERY[NAME='FILE_SIZE_NEW']/VALUE").InnerText)
            Assert.Equal(lWorkbook, lAnswered.Take(lSizeNew).ToArray())
            ' The CLUSTR values of the rows add up to the precalculated size.
            Assert.Equal(lSizeNew, lAnswer.SelectNodes("C_T_BIN_FILE/RSRWBSTORE/CLUSTR").Cast(Of XmlNode)().Sum(Function(lRow) CInt(lRow.InnerText)))
            Dim lMessages As XmlNodeList = lAnswer.SelectNodes("E_T_MESSAGE/BICS_PROV_MESSAGE")
            Assert.All(lMessages.Cast(Of XmlNode)(), Sub(lMessage) Assert.Equal("S", lMessage("MSGTY").InnerText))
            ' Calculate reports the variant and each variable as NAME = 'LOW'.
            Assert.Contains("'V1', YEAR = '2026'", Text(lMessages))
            ' After precalculation the session's instance is released, so the server is free with
            ' all 3 instances.
            Assert.Equal("00/3", Status(lServer))
        End Using
    End Sub

    <Fact>
    Public Sub FourthLaunchFindsNoFreeInstance()
        Using lServer As ServerProcess = ServerProcess.Start()
            ' Three sessions take every instance, so the fourth launch fails in BExInstances.Add.
            For Each lSession As String In {"L1", "L2", "L3"}
                Assert.EndsWith("Connection passed", Text(Launch(lServer, lSession)))
            Next
            Dim lRefused As XmlNodeList = Launch(lServer, "L4")
            Assert.Equal("E", lRefused(lRefused.Count - 1)("MSGTY").InnerText)
            Assert.EndsWith("Connection not passed", Text(lRefused))
            Assert.Equal("01/0", Status(lServer))
        End Using
    End Sub

    <Fact>
    Public Sub PrecalculateForAnUnknownSessionAnswersErrorsAndNoRows()
        Using lServer As ServerProcess = ServerProcess.Start()
            ' No instance exists for session NONE, so the call must answer only error messages and
            ' clear the rows it was sent.
            Dim lAnswer As XmlElement = lServer.CallFunction("<RS_PREC_PRECALCULATE><I_SESSIONID>NONE</I_SESSIONID>" & _
                "<C_T_BIN_FILE><RSRWBSTORE><CLUSTD>AAAA</CLUSTD></RSRWBSTORE></C_T_BIN_FILE></RS_PREC_PRECALCULATE>")
            Dim lMessages As XmlNodeList = lAnswer.SelectNodes("E_T_MESSAGE/BICS_PROV_MESSAGE")
            Assert.NotEmpty(lMessages)
            Assert.All(lMessages.Cast(Of XmlNode)(), Sub(lMessage) Assert.Equal("E", lMessage("MSGTY").InnerText))
            Assert.Empty(lAnswer.SelectNodes("C_T_BIN_FILE/RSRWBSTORE"))
        End Using
    End Sub
End Class
