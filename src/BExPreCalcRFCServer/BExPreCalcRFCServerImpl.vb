Imports System.IO
Imports SAP.Connector
Imports com.sap.bi.et.precalculation.BExPrecInstance
Imports System.Reflection
Imports System.Threading

Namespace BExPreCalcRFCServer
''' <summary>
''' The RFC servers own implementation of the server-side functions.
''' </summary>
Public Class BExPreCalcRFCServerImpl
    Inherits BExPreCalcRFCServer

    ' The software has been changed to reflect a call stack sequence or 
    ' requirement for running mulitple, simultaneous implicit calls into 
    ' Microsoft Office Excel. These changes are required to support
    ' maintaining an MS Excel call stack equivalent to prior to Excel 2013
    Private Const cMaxServers As Integer = 1
    ''' <summary>
    ''' Three precalculation slots, numbered 1 to 3, are Shared, so every server object that Main
    ''' creates draws on the same slots.
    ''' </summary>
    Private Shared ReadOnly psDll1 As New BexExcelPrecDll(1)
    Private Shared ReadOnly psDll2 As New BexExcelPrecDll(2)
    Private Shared ReadOnly psDll3 As New BexExcelPrecDll(3)

    'in case we decide to to have more instances we only need to add a variable and modify all the following methods
    Private Shared psDll1InUse As Boolean = False
    Private Shared psDll2InUse As Boolean = False
    Private Shared psDll3InUse As Boolean = False

    ''' <summary>
    ''' Links a BW session id to its slot number. RS_PREC_LAUNCH_EXCEL adds the entry, and the first
    ''' precalculate or abort call for that session removes it. Whether the entry is still present
    ''' decides whether cleanup runs.
    ''' </summary>
    Private Shared ReadOnly psMapSessionId As New Hashtable
    ''' <summary>
    ''' Counts active sessions across all server objects. It is raised at launch and lowered at
    ''' cleanup with Interlocked, and RS_PREC_GET_SERVER_STATUS reports it.
    ''' </summary>
    Private Shared pInstances As Integer = 0
    Delegate Sub HostStop(ByVal iInstance As BExPreCalcRFCServerImpl)
    Event StopHost As HostStop
    ''' <summary>
    ''' Parameters carry the raising instance, a message number, a class marker and text, plus
    ''' parameters for the handler. RS_PREC_STOP_RFC_SERVER raises it with number 600 and class "I".
    ''' </summary>
    Delegate Sub TraceStep(ByVal iImpl As BExPreCalcRFCServerImpl, ByVal iMessageNr As Integer, ByVal iClassName As String, ByVal Message As String, ByVal iParams() As String)
    Event TraceStepEvent As TraceStep
    Delegate Sub ClearLogFile()
    Event ClearLogEvent As ClearLogFile
    Public pInstanceName As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Args() As String, ByVal Host As SAPServerHost)
        MyBase.New(Args, Host)
    End Sub

    Protected Overrides Sub RS_PREC_GET_SERVER_STATUS(ByRef E_S_STATE As RSR_S_PREC_STATE)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' implicit call from BW server
        ' C_ACT_FREE : (0) - no instance is busy
        ' C_ACT_BUSY : (1) - at least one instance is busy 
        E_S_STATE = New RSR_S_PREC_STATE
        Try
            Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_GET_SERVER_STATUS - Inside get server state")

        Catch excep As Exception
            Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_GET_SERVER_STATUS - Inside get server state - got an error")
        End Try
        ' cMaxServers is 1, so one active session is enough to report "01" (busy). For example,
        ' pInstances = 1 reports "01", and only 0 reports "00".
        If pInstances >= cMaxServers Then E_S_STATE.CURRENT_ACTIVITY = "01" Else E_S_STATE.CURRENT_ACTIVITY = "00"
        E_S_STATE.CURRENT_INSTANCES = pInstances
        Console.WriteLine("Server requested Status")

        Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_GET_SERVER_STATUS - The state returned is " + E_S_STATE.CURRENT_ACTIVITY)
        Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_GET_SERVER_STATUS - The instances returned is " & E_S_STATE.CURRENT_INSTANCES)
        Trace.Flush()
    End Sub

    ''' <summary>
    ''' Appends each row's LINE as one text line to I_FILENAME. E_SUBRC is always returned as 0, and
    ''' errors while writing pass to the caller after the writer is closed.
    ''' </summary>
    Protected Overrides Sub RS_PREC_OPEN_HUB(ByVal I_FILENAME As System.String, ByRef E_SUBRC As Int32, ByRef I_T_DATA As RSBO_S_CHARLINETable)
        Dim loItem As RSBO_S_CHARLINE
        Dim loStreamWriter As StreamWriter
        Dim loException As Exception
        E_SUBRC = 0

        Console.WriteLine("RSBO_OPEN_HUB Start of writing File " & I_FILENAME.ToString())
        Try
            ' The append constructor creates the file if it is missing. If it throws, a second
            ' attempt opens the file in overwrite mode, and any failure there is not caught.
            loStreamWriter = New StreamWriter(I_FILENAME, True)
        Catch loException
            loStreamWriter = New StreamWriter(I_FILENAME, False)
        End Try

        Try
            For Each loItem In I_T_DATA
                loStreamWriter.WriteLine(loItem.LINE.ToString())
            Next loItem
        Finally
            loStreamWriter.Close()
        End Try
        Console.WriteLine("RSBO_OPEN_HUB: finish writing File " & I_FILENAME.ToString())
    End Sub

    Protected Overrides Sub RS_PREC_LAUNCH_EXCEL(ByVal GWHOST As String, ByVal GWSERVICE As String, ByVal NEWVERSION As String, ByVal SESSIONID As String,
        ByVal SYSNO As String, ByVal USER As String)
        ' implicit call from BW server
        Dim lInstanceID As Integer
        Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_LAUNCH_EXCEL -Init Connection Host " + GWHOST + " Service " + GWSERVICE +
            " SYSNO " + SYSNO + " User " + USER)
        Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_LAUNCH_EXCEL -SESSIONID - " + SESSIONID)
        Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_LAUNCH_EXCEL -lInstanceID - " + CStr(lInstanceID))
        Trace.Flush()

        ' The counter is raised before a slot is chosen, so status reports busy as soon as launch
        ' begins.
        IncreaseInstances()
        ' Returns 0 when all three slots are taken. No Case matches 0, so nothing is initialised,
        ' but the session is still mapped to 0.
        lInstanceID = GetFreeInstanceID()
        ' Hashtable.Add throws ArgumentException if SESSIONID is already mapped, and by then the
        ' counter has already been raised.
        psMapSessionId.Add(SESSIONID, lInstanceID)

        Select Case lInstanceID
            Case 1
                ' The slot receives the connection data together with this application's base
                ' directory, which later calls also pass in.
                psDll1.InitConnection(SYSNO, USER, GWSERVICE, GWHOST, SESSIONID, AppDomain.CurrentDomain.BaseDirectory, NEWVERSION)
                psDll1InUse = True

                Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_LAUNCH_EXCEL -InitConnection of Dll1")
                Trace.Flush()
            Case 2
                psDll2.InitConnection(SYSNO, USER, GWSERVICE, GWHOST, SESSIONID, AppDomain.CurrentDomain.BaseDirectory, NEWVERSION)
                psDll2InUse = True

                Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_LAUNCH_EXCEL -InitConnection of Dll2")
                Trace.Flush()
            Case 3
                psDll3.InitConnection(SYSNO, USER, GWSERVICE, GWHOST, SESSIONID, AppDomain.CurrentDomain.BaseDirectory, NEWVERSION)
                psDll3InUse = True

                Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_LAUNCH_EXCEL -InitConnection of Dll3")
                Trace.Flush()
        End Select
    End Sub

    ''' <summary>
    ''' Returns "X" when the ClearLogEvent handlers finish and " " when one of them throws. With no
    ''' handler attached, the result is still "X".
    ''' </summary>
    Protected Overrides Sub RS_PREC_INITIALIZE_LOG(ByRef E_SUBRC As RSBOOL)
        ' implicit call from BW server
        E_SUBRC = New RSBOOL
        Try
            RaiseEvent ClearLogEvent()
            E_SUBRC.BOOL = "X"
        Catch ex As Exception
            E_SUBRC.BOOL = " "
        End Try
    End Sub

    ''' <summary>
    ''' IDUMMY is not read. The method starts BExServiceRestarter.exe from this assembly's folder
    ''' with "-c1", then notifies StopHost listeners, then stops this server object.
    ''' </summary>
    Protected Overrides Sub RS_PREC_STOP_RFC_SERVER(ByVal IDUMMY As System.String)

        Dim curAssembly As Assembly

        'Get the current assembly.
        curAssembly = Assembly.GetExecutingAssembly
        Dim str(0) As String
        ' ApplicationServer comes from the inherited connection and is passed as the only trace
        ' parameter.
        str(0) = conn.ApplicationServer

        RaiseEvent TraceStepEvent(Me, 600, "I", "Instance" & conn.ApplicationServer & " send Stop command", str)
        Process.Start(System.IO.Path.GetDirectoryName(curAssembly.Location) + "\\" + "BExServiceRestarter.exe", "-c1")
        RaiseEvent StopHost(Me)
        Me.Stop()


    End Sub

    Protected Overrides Sub RS_PREC_PRECALCULATE(ByVal I_REQUESTEDTYPE As System.String, ByVal I_SESSIONID As System.String,
    ByVal I_TRANSPRINTER As System.String, ByVal I_VARIANT As System.String, ByRef C_T_BIN_FILE As RSRWBSTORETable,
    ByRef I_T_SERVERPROPERTIES As RRX_T_W3QUERY, ByRef I_T_VAR As RSR_PREC_T_VAR, ByRef I_T_WORKBOOKPROPERTIES As RRX_T_W3QUERY)
        ' I_T_WORKBOOKPROPERTIES is the I_T_DOCUMENTPROPERTIES transfer parameter

        Dim lIndex As Integer
        Dim lFileName As String
        Dim lLineNumber As Integer

        Dim lInstanceID As Integer = 0
        Dim loCRWBSTORE As New RSRWBSTORE
        Dim lByte As Byte
        Dim lBytes() As Byte

        ' Source File
        ' ==============================================
        Dim fs As FileStream
        Dim w As BinaryWriter
        Dim lError As Exception
        Dim lReleased As Boolean

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' implicit call from BW server
        Try
            Try
                Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - Calculation Request: Type " & I_REQUESTEDTYPE &
                " Printer:" & I_TRANSPRINTER & " SessionID:" & I_SESSIONID)
                Trace.Flush()

                ' Reading a session id that is not mapped gives Nothing, which converts to 0. Such
                ' a session then matches no Case, so lFileName stays Nothing.
                lInstanceID = psMapSessionId.Item(I_SESSIONID)

                ' "X" marks an abort request. It calls Abort_calculation on the session's slot and
                ' skips the file round trip. The Finally below still frees that slot, so the
                ' running calculation finds the session already released.
                If I_REQUESTEDTYPE = "X" Then
                    ' Modify the RS_PREC_PRECALCULATE function to prevent multiple MS Excel calls
                    Select Case lInstanceID
                        Case 1
                            psDll1.Abort_calculation()
                            Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - Called Abort Calculation on dll1")
                        Case 2
                            psDll2.Abort_calculation()
                            Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - Called Abort Calculation on dll2")
                        Case 3
                            psDll3.Abort_calculation()
                            Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - Called Abort Calculation on dll3")
                    End Select
                    Trace.Flush()
                Else
                    ' Determine the appropriate file name for the instance
                    Select Case lInstanceID
                        Case 1
                            lFileName = psDll1.FileName()
                            Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - FileName: " & lFileName)
                        Case 2
                            lFileName = psDll2.FileName()
                            Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - FileName: " & lFileName)
                        Case 3
                            lFileName = psDll3.FileName()
                            Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - FileName: " & lFileName)
                    End Select
                    Trace.Flush()

                    ' CreateNew throws IOException if the file already exists. That error, like
                    ' the others here, is kept in lError and thrown again only after the slot is
                    ' freed.
                    fs = New FileStream(lFileName, FileMode.CreateNew)
                    w = New BinaryWriter(fs)

                    Dim loCRWBSTORE2 As RSRWBSTORE
                    Try
                        For Each loCRWBSTORE2 In C_T_BIN_FILE
                            ' Writes each row's whole CLUSTD array as raw bytes in table order,
                            ' with no length prefix, and rebuilds the workbook that BW sent in
                            ' chunks.
                            w.Write(loCRWBSTORE2.CLUSTD)
                        Next
                    Finally
                        w.Close()
                        fs.Close()
                    End Try

                    Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - Request transfered to Prec-DLL")
                    Trace.Flush()

                    Select Case lInstanceID
                        Case 1
                            ' The slot is given the workbook file, the inherited connection's
                            ' Accept value and the three parameter tables converted to ADO
                            ' DataTables. The result is then read back through GetBytes.
                            psDll1.Calculate(lFileName, I_REQUESTEDTYPE, conn.Accept, AppDomain.CurrentDomain.BaseDirectory, I_T_WORKBOOKPROPERTIES.ToADODataTable, I_T_SERVERPROPERTIES.ToADODataTable, I_VARIANT, I_TRANSPRINTER, I_T_VAR.ToADODataTable)
                        Case 2
                            psDll2.Calculate(lFileName, I_REQUESTEDTYPE, conn.Accept, AppDomain.CurrentDomain.BaseDirectory, I_T_WORKBOOKPROPERTIES.ToADODataTable, I_T_SERVERPROPERTIES.ToADODataTable, I_VARIANT, I_TRANSPRINTER, I_T_VAR.ToADODataTable)
                        Case 3
                            psDll3.Calculate(lFileName, I_REQUESTEDTYPE, conn.Accept, AppDomain.CurrentDomain.BaseDirectory, I_T_WORKBOOKPROPERTIES.ToADODataTable, I_T_SERVERPROPERTIES.ToADODataTable, I_VARIANT, I_TRANSPRINTER, I_T_VAR.ToADODataTable)
                    End Select


                    Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - Finished Calculate")
                    Trace.Flush()

                    Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - reading file contents")
                    Trace.Flush()

                    ' Destination File
                    ' ==============================================
                    '
                    ' support multiple instances of MS Excel 
                    If lInstanceID = 1 Then
                        lBytes = psDll1.GetBytes
                    ElseIf lInstanceID = 2 Then
                        lBytes = psDll2.GetBytes
                    ElseIf lInstanceID = 3 Then
                        lBytes = psDll3.GetBytes
                    Else    'usually 0 here - we don't know the instance - use a default
                        ' Slot 0 means the session matched no slot, so the bytes are taken from
                        ' slot 1.
                        lBytes = psDll1.GetBytes
                    End If


                    Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - creating the workbook structure")
                    Trace.Flush()
                    'we have to take everything from the file here now:
                    C_T_BIN_FILE.Clear()
                    ' The result is split into rows of 2886 bytes. For example, 6000 bytes give
                    ' rows 0 and 1 with CLUSTR 2886 each (5772 bytes) and row 2 with CLUSTR 228.
                    ' lIndex and lLineNumber start at 0.
                    loCRWBSTORE.CLUSTD = New Byte(2885) {}  '2886 bytes, all used

                    '#######################################################################################################

                    For Each lByte In lBytes
                        loCRWBSTORE.CLUSTD(lIndex) = lByte
                        lIndex = lIndex + 1

                        ' A full row is stored and a fresh buffer starts. A new RSRWBSTORE is
                        ' needed each time because the table keeps the object that was added.
                        If lIndex = 2886 Then
                            lIndex = 0

                            loCRWBSTORE.LINENUMBER = lLineNumber
                            loCRWBSTORE.OBJVERS = "A"
                            loCRWBSTORE.CLUSTR = 2886

                            C_T_BIN_FILE.Add(loCRWBSTORE)
                            loCRWBSTORE = New RSRWBSTORE
                            loCRWBSTORE.CLUSTD = New Byte(2885) {}
                            lLineNumber = lLineNumber + 1
                        End If
                    Next

                    ' Last line is not filled with 2886 byes -> need to add one more row.
                    If lIndex > 0 Then
                        ' CLUSTR holds the number of valid bytes in the last buffer. The rest of
                        ' its 2886-byte CLUSTD stays zero.
                        loCRWBSTORE.LINENUMBER = lLineNumber
                        loCRWBSTORE.OBJVERS = "A"
                        loCRWBSTORE.CLUSTR = lIndex

                        C_T_BIN_FILE.Add(loCRWBSTORE)
                        lLineNumber = lLineNumber + 1
                    End If
                End If
            Catch excep As Exception
                Trace.WriteLine("***** BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - Error - " & excep.Message)
                Trace.Flush()
                lError = excep
            End Try
        Finally
            ' An abort request for this session may have released its instance already.
            lReleased = Not psMapSessionId.ContainsKey(I_SESSIONID)
            ' Cleanup runs only while the session is still mapped, so the slot's process and file
            ' are released and the counter is lowered once per session, even when an abort and a
            ' calculation both finish.
            If Not lReleased Then
                ' Each thread instance will be assigned to a specific MS Excel instance
                Select Case lInstanceID
                    Case 1
                        psDll1.KillProc()
                        psDll1.DeleteFile()
                    Case 2
                        psDll2.KillProc()
                        psDll2.DeleteFile()
                    Case 3
                        psDll3.KillProc()
                        psDll3.DeleteFile()
                End Select
                DecreaseInstances()
            End If
        End Try

        ' The mapping and the in-use flag are released after the Finally, so the slot is free
        ' again before any stored error is thrown.
        If Not lReleased Then
            psMapSessionId.Remove(I_SESSIONID)
            ' each thread instance will be assigned to a specific MS Excel instance
            Select Case lInstanceID
                Case 1
                    psDll1InUse = False
                Case 2
                    psDll2InUse = False
                Case 3
                    psDll3InUse = False
            End Select
        End If
        ' The caller learns of a failed precalculation.
        If lError IsNot Nothing Then Throw lError

        Trace.WriteLine("BExPreCalcRFCServerImpl:RS_PREC_PRECALCULATE - reading file contents locally " + lFileName)
        Trace.Flush()
        ' Runs only after a successful calculation. It writes the returned bytes to the slot's
        ' file name with CreateNew, which throws if a file with that name exists at this point.
        If lFileName IsNot Nothing AndAlso lBytes IsNot Nothing Then
            fs = New FileStream(lFileName, FileMode.CreateNew)
            w = New BinaryWriter(fs)
            w.Write(lBytes)
            w.Close()
            fs.Close()
        End If
    End Sub

    Protected Overrides Sub RS_PREC_GET_CURRENT_LOG(ByRef E_LOG As System.String)
        Dim lStr As System.String
        Dim lReadStream As StreamReader
        Dim lLogFile As FileStream

        ' The log is read from %TEMP%\BExPrecalcLog.txt. FileShare.ReadWrite lets it be opened
        ' while another writer holds it, and a missing file makes File.Open throw to the caller.
        lStr = Environment.GetEnvironmentVariable("TEMP") + "\BExPrecalcLog.txt"
        lLogFile = File.Open(lStr, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        lReadStream = New StreamReader(lLogFile)

        E_LOG = lReadStream.ReadToEnd
        lReadStream.Close
        lLogFile.Close
    End Sub

    Private Sub IncreaseInstances()
        Interlocked.Increment(pInstances)
    End Sub

    Private Sub DecreaseInstances()
        Interlocked.Decrement(pInstances)
    End Sub

    ' This function will be used to identify which MS Excel instance 
    ' the current request/thread should use.
    Private Function GetFreeInstanceID() As Integer
        ' Slots are checked in fixed order, so the lowest free number always wins. For example, if
        ' slot 1 is busy and slot 2 is free, the result is 2.
        If psDll1InUse = False Then
            Return 1
        ElseIf psDll2InUse = False Then
            Return 2
        ElseIf psDll3InUse = False Then
            Return 3
        Else
            Return 0
        End If
    End Function


    Public Sub AddHandlers()
        Try
        Catch excep As Exception
        End Try
    End Sub

    Public Shared Sub Main(ByVal Args() As System.String)
        ' Declare and create a new host object for deployment.
        Dim lcmd As String
        Dim loServerHost As New SAPServerHost()
        Dim loRFCServer As BExPreCalcRFCServerImpl

        ' Change the number of parallel RFC server instances by changing the For... statement.
        For lInstance As Integer = 0 To 3
            Console.WriteLine("Create RFC Server BExPreCalcRFCServerImpl instance {0}", lInstance)
            ' Initialize a new RFC server.
            loRFCServer = New BExPreCalcRFCServerImpl(Args, loServerHost)
        Next

        ' Start the server host. This will start all RFC server instances.
        Try
            Console.WriteLine("Start RFC Server BExPreCalcRFCServerImpl instances")
            ' If starting the host fails, the message is shown and Main returns after RETURN is
            ' pressed, without entering the command loop.
            loServerHost.Start()
        Catch excep As Exception
            ' Catch an error if starting the server host fails.
            Console.WriteLine(excep.Message)
            Console.WriteLine("Hit RETURN to exit!")
            Console.ReadLine()
            Exit Sub
        End Try

        Console.WriteLine("To stop BExPreCalcRFCServerImpl, please enter Stop!")

        lcmd = ""
        ' Commands are matched exactly and case-sensitively. Unknown input is ignored, and only
        ' "Exit" ends the loop, after stopping the host.
        Do
            lcmd = Console.ReadLine
            Select Case lcmd
                Case "Stop"
                    ' Stops the server.
                    loServerHost.Stop()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances stopped.")
                Case "Start"
                    ' Start or restart the server.
                    loServerHost.Start()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances started.")
                Case "Pause"
                    ' Pauses the server. Any existing client connections are maintained.
                    loServerHost.Pause()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances paused.")
                Case "Continue"
                    ' Continue paused server. Any existing client connections are still available.
                    loServerHost.Continue()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances resumed.")
                Case "Clear"
                    ' Clears the server and removes all instances of the RFC servers.
                    loServerHost.RemoveAllSAPServers()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances stopped and removed.")
                Case "Exit"
                    ' Stop the server before exiting the console application.
                    loServerHost.Stop()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances stopped and program exits.")
                Case Else
                    ' Unknown.
            End Select
        Loop Until lcmd = "Exit"
    End Sub
End Class
End Namespace
