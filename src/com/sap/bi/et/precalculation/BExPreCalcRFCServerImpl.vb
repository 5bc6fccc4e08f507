#Region "Imports"
Imports SAP.Connector
Imports System.IO
Imports System.Reflection
Imports System.Threading
#End Region

Namespace com.sap.bi.et.precalculation
''' <summary>
''' Implements BExPreCalcRFCServer
''' </summary>
Public Class BExPreCalcRFCServerImpl
    Inherits BExPreCalcRFCServer
    ''' <summary>
    ''' Raised by RS_PREC_INITIALIZE_LOG instead of clearing the trace directly when the entry
    ''' executable is BExPrecalcWorker.exe, so whatever handles this event does the clearing in that
    ''' process.
    ''' </summary>
    Public Event clearTrace()
    Private Const cMaxServers As Integer = 1
    ''' <summary>
    ''' Flag values written into RSBOOL.BOOL by RS_PREC_INITIALIZE_LOG: cTrue when the log was
    ''' cleared, cFalse when clearing threw.
    ''' </summary>
    Private Const cTrue As String = "X"
    Private Const cFalse As String = ""
    Private Const cEnvVariableInfoProviderFolder As String = "BW_FILEPROV_FOLDER"
    ''' <summary>
    ''' Process-wide count of server objects created so far; the constructor reads and increments it
    ''' under LockMe, so each object gets a distinct pServerNumber starting at 0.
    ''' </summary>
    Private Shared psServerCount As Integer
    Private pServerNumber As Integer
    ''' <summary>
    ''' Set once a precalculation has ended inside BExPrecalcWorker.exe; from then on
    ''' RS_PREC_GET_SERVER_STATUS reports busy with no free instance while killMeAsync shuts the
    ''' process down.
    ''' </summary>
    Private pLockedInstance As Boolean
    ''' <summary>
    ''' Set only after a successful RS_PREC_LAUNCH_EXCEL; inside BExPrecalcWorker.exe it makes the
    ''' status call report busy.
    ''' </summary>
    Private pInUse As Boolean
    ''' <summary>
    ''' Per-object switch flipped by ToggleVisibleState and ORed into ExcelApp.Visible before each
    ''' calculation, so it can make an Excel instance visible but never hides one that is already
    ''' visible.
    ''' </summary>
    Private pVisibleState As Boolean = False
    Public Delegate Sub HostStop(ByVal iInstance As BExPreCalcRFCServerImpl)
    ''' <summary>
    ''' Used as MSGID for every message this class builds, alongside the three-digit numbers below.
    ''' </summary>
    Private Const cPrecalc As String = "RSRPREC"
    Private Const cMSGNOUnhandledException As String = "001"
    Private Const cMSGNOGenericMessage As String = "002"
    ''' <summary>
    ''' Byte capacity of one RSRWBSTORE line; FillRSRWBSTORE cuts output into chunks of this size.
    ''' For 6000 bytes that gives lines of 2886, 2886 and 228 bytes.
    ''' </summary>
    Private Const cSizeClustd As Integer = 2886
    Private Const cObjversActive As String = "A"

    ''' <summary>
    ''' Raised by killMeAsync before its 20-second wait, ahead of Me.Stop and the process kill.
    ''' </summary>
    Public Event stopHost()

    ''' <summary>
    ''' Next number handed out by ThreadName to an unnamed thread; guarded by psThreadCountString.
    ''' </summary>
    Private Shared psThreadCount As Integer
    ''' <summary>
    ''' Shared by every server object in the process and indexed by session id: RS_PREC_LAUNCH_EXCEL
    ''' adds an entry, RS_PREC_PRECALCULATE uses it, LeaveRS_PREC_PRECALCULATE releases it, and
    ''' DoStop walks all of them.
    ''' </summary>
    Private Shared psInstances As New BExInstances
    ''' <summary>
    ''' Lock object for psServerCount in the constructor; psThreadCountString below is the lock
    ''' object for psThreadCount.
    ''' </summary>
    Private Shared LockMe As String = "LockME"
    Private Shared psThreadCountString As String = "LockThreadCountString"

    ''' <summary>
    ''' Name of the current thread, a running number is assigned if the thread has no name yet.
    ''' </summary>
    Private Shared ReadOnly Property ThreadName() As String
        Get
            ' Only the current thread names itself here, so the lock has to cover just the shared
            ' counter. The first unnamed caller gets "0", the next "1", and so on; a thread that
            ' already has a name keeps it.
            If Thread.CurrentThread.Name = "" Then
                SyncLock psThreadCountString
                    Thread.CurrentThread.Name = psThreadCount.ToString()
                    psThreadCount = psThreadCount + 1
                End SyncLock
            End If
            Return Thread.CurrentThread.Name
        End Get
    End Property

    Public Sub New(ByVal Args As String(), ByVal Host As SAPServerHost)
        MyBase.New(Args, Host)
        ' Read and increment happen under one lock, so two servers built on different threads
        ' cannot get the same number.
        SyncLock LockMe
            pServerNumber = psServerCount
            psServerCount = psServerCount + 1
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes one workbook that is stored in I_T_BIN into the file system. 
    ''' It copies the binary data into one file in the file system.
    ''' </summary>
    ''' <param name="iFilename">name of the target file in the file system</param>
    ''' <param name="I_T_BIN">binary structure</param>
    Friend Shared Sub PersistWorkbook( _
    ByVal iFilename As String, _
    ByVal I_T_BIN As RSRWBSTORETable, _
    Optional ByVal iExtension As String = "xls", _
    Optional ByVal iFileSize As Integer = 0)

        ' Refuses to overwrite. FileMode.CreateNew below also throws if the file appears between
        ' this check and the open.
        If File.Exists(iFilename) Then
            BExTrace.WriteLine("File " & iFilename & " already exists.")
            Throw New System.Exception("File already exsist!")
        End If

        Dim lStream As FileStream = New FileStream(iFilename, FileMode.CreateNew)
        Dim lWriter As BinaryWriter = New BinaryWriter(lStream)

        Dim i As Integer
        ' When iFileSize is nonzero, lFilepos is the number of bytes still owed. Example with
        ' iFileSize 6000 and three 2886-byte lines: the first is written whole (3114 left), the
        ' second whole (228 left), and only 228 bytes of the third, so the padding is cut and the
        ' file is exactly 6000 bytes.
        Dim lFilepos As Integer = iFileSize
        Dim lLength As Integer = 0

        Try
            For Each lLine As RSRWBSTORE In I_T_BIN
                ' iFileSize 0 means no size was given, so every CLUSTD is written whole, including
                ' any padding in the last line.
                If iFileSize <> 0 Then
                    ' Once lFilepos reaches zero or below, the inner loop runs from 0 to a
                    ' negative bound and writes nothing, so any further lines are skipped.
                    If lFilepos < lLine.CLUSTD.Length Then
                        For i = 0 To lFilepos - 1
                            lWriter.Write(lLine.CLUSTD(i))
                        Next
                    Else
                        lWriter.Write(lLine.CLUSTD)
                        lLength = lLength + lLine.CLUSTD.Length
                    End If
                    lFilepos = lFilepos - lLine.CLUSTD.Length
                Else
                    lWriter.Write(lLine.CLUSTD)
                End If
            Next
        Finally
            ' Closed even when a write throws; the exception still propagates, so AddFile is not
            ' reached for a partial file.
            lWriter.Close()
            lStream.Close()
        End Try

        BExFileUtilities.AddFile(iFilename)

        ' A missing file after the write is only traced, not thrown.
        If File.Exists(iFilename) = False Then
            BExTrace.WriteLine("Failed to persist " & iFilename)
        End If

    End Sub
    ''' <summary>
    ''' Replaces the contents of E_T_BIN with iBytes cut into 2886-byte lines. The table is created
    ''' if the caller passed Nothing; otherwise the caller's table is cleared and refilled.
    ''' </summary>
    Private Shared Sub FillRSRWBSTORE(ByRef iBytes As Byte(), ByRef E_T_BIN As RSRWBSTORETable)

        Dim i As Integer = 0

        If E_T_BIN Is Nothing Then
            E_T_BIN = New RSRWBSTORETable
        Else
            E_T_BIN.Clear()
        End If

        ' Runs while the chunk start offset lies inside the array, so an empty array produces no
        ' lines.
        While i * cSizeClustd < iBytes.Length

            Dim line As New RSRWBSTORE
            ' Line numbers are 1-based and consecutive.
            line.LINENUMBER = i + 1
            line.CLUSTR = cSizeClustd

            ' CLUSTD is always a full 2886-byte array; in the last line the bytes past CLUSTR stay
            ' zero.
            line.CLUSTD = New Byte(cSizeClustd - 1) {}
            line.OBJVERS = cObjversActive

            ' True when more data follows this chunk. For 6000 bytes, chunk 3 has 6000 - 8658 < 0,
            ' so it copies the 228-byte remainder and sets CLUSTR to 228. An exact multiple of
            ' 2886 also lands here on its last chunk, copying 2886 bytes.
            If iBytes.Length - (i + 1) * cSizeClustd > 0 Then
                Buffer.BlockCopy(iBytes, i * cSizeClustd, line.CLUSTD, 0, cSizeClustd)
            Else
                Buffer.BlockCopy(iBytes, i * cSizeClustd, line.CLUSTD, 0, iBytes.Length - i * cSizeClustd)
                line.CLUSTR = CShort(iBytes.Length - i * cSizeClustd)
            End If

            E_T_BIN.Add(line)

            i = i + 1
        End While
    End Sub
    ''' <summary>
    ''' Returns the current state of the server , free instances and the state of the worker instance
    ''' </summary>
    ''' <param name="E_S_STATE">State</param>
    Protected Overrides Sub RS_PREC_GET_SERVER_STATUS(ByRef E_S_STATE As RSR_S_PREC_STATE)

        Try
            BExTrace.WriteLine("RS_PREC_GET_SERVER_STATUS invoked.")

            ' The entry executable's file name tells the standalone server apart from
            ' BExPrecalcWorker.exe; several methods in this class branch on it.
            Dim ServerName As String = Path.GetFileName([Assembly].GetEntryAssembly().Location)

            E_S_STATE = New RSR_S_PREC_STATE()


            ' Pool-wide figures come first and may be overridden below for this object.
            E_S_STATE.CURRENT_INSTANCES = psInstances.getFreeInstances()
            E_S_STATE.CURRENT_ACTIVITY = psInstances.getState()

            BExTrace.WriteLine("RS_PREC_GET_SERVER_STATUS finished")

            ' VB's And binds tighter than Or, so this reads as: locked, or (running as the worker
            ' and in use).
            If pLockedInstance = True Or ServerName = "BExPrecalcWorker.exe" And pInUse Then
                E_S_STATE.CURRENT_ACTIVITY = "01" 'Status Busy
                E_S_STATE.CURRENT_INSTANCES = 0 'No instance free
            End If

        Catch ex As Exception
            ' Any failure is only traced; E_S_STATE keeps whatever it held when the exception was
            ' thrown.
            BExTrace.WriteLine(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Open Hub function that allows BW to write to an object in the file system.
    ''' </summary>
    ''' <param name="I_FILENAME">The name of the file to be written to.</param>
    ''' <param name="E_SUBRC">Return code for the RFC call.</param>
    ''' <param name="I_T_DATA">Data to be written into the file.</param>
    Protected Overrides Sub RS_PREC_OPEN_HUB(ByVal I_FILENAME As String, ByRef E_SUBRC As Integer, ByRef I_T_DATA As RSBO_S_CHARLINETable)
        Try
            ' Set to 0 up front; the outer Catch sets it to 1 for any failure, including a failure
            ' to open the file at all.
            E_SUBRC = 0
            Console.WriteLine("RSBO_OPEN_HUB Start of writing File " & I_FILENAME.ToString())

            Dim streamWriter As StreamWriter
            Try
                ' Appends, creating the file if it is missing; if that constructor throws, the
                ' second attempt opens the file for overwrite.
                streamWriter = New StreamWriter(I_FILENAME, True)
            Catch ex As Exception
                streamWriter = New StreamWriter(I_FILENAME, False)
            End Try

            Try
                For Each Line As RSBO_S_CHARLINE In I_T_DATA
                    streamWriter.WriteLine(Line.LINE.ToString())
                Next
            Finally
                ' Closed even when a line fails, so the file handle is released before the outer
                ' Catch reports E_SUBRC 1.
                streamWriter.Close()
            End Try
        Catch ex As Exception
            BExTrace.WriteLine(ex)
            E_SUBRC = 1
        End Try
    End Sub

    ''' <summary>
    ''' Function that is used to check that the server and Excel are running and connected to the workbook or it starts them if not.
    ''' </summary>
    ''' <param name="E_T_MESSAGE">Return table of messages.</param>
    Protected Overrides Sub RS_PREC_LAUNCH_EXCEL(ByVal GWHOST As String, _
                                                 ByVal GWSERVICE As String, _
                                                 ByVal JOBNAME As String, _
                                                 ByVal NEWVERSION As String, _
                                                 ByVal SESSIONID As String, _
                                                 ByVal SYSNO As String, _
                                                 ByVal USER As String, _
                                                 ByRef E_T_MESSAGE As BICS_PROV_T_MESSAGE)
        ' Defaults to False, so any exception before InitConnection returns ends in "Connection
        ' not passed" below.
        Dim lSuccess As Boolean
        Try
            BExTrace.WriteLine("RS_PREC_LAUNCH_EXCEL invoked in thread " & ThreadName & " and job '" & JOBNAME & "'.")
            If E_T_MESSAGE Is Nothing Then
                E_T_MESSAGE = New BICS_PROV_T_MESSAGE()
            End If

            ' Registers the session id in the shared pool; RS_PREC_PRECALCULATE later looks up the
            ' same key.
            psInstances.Add(SESSIONID)
            Dim TextResult As String = ""

            BExTrace.WriteLine("InitConnection in thread " & ThreadName)
            ' Gateway, system number, user and session id go to the session's pool entry;
            ' TextResult is then checked and turned into a success or an error message depending
            ' on lSuccess.
            lSuccess = psInstances(SESSIONID).InitConnection(SYSNO, USER, GWSERVICE, GWHOST, SESSIONID, NEWVERSION, TextResult)
            BExTrace.WriteLine("EndOfInitConnection in thread" & ThreadName)

            If TextResult <> "" Then

                If lSuccess = True Then
                    ' Common confirmation code.
                    StringToMessage(TextResult, _
                                    E_T_MESSAGE, _
                                    "S", _
                                    cPrecalc, _
                                    cMSGNOGenericMessage)

                    ' Reports the file version of the executing assembly as a second success line.
                    StringToMessage("Version: " & _
                                  FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly().Location).FileVersion, _
                                  E_T_MESSAGE, _
                                  "S", _
                                  cPrecalc, _
                                  cMSGNOGenericMessage)
                Else

                    ' Generic error message that tells that the connection was not started.
                    StringToMessage(TextResult, _
                                    E_T_MESSAGE, _
                                    "E", _
                                    cPrecalc, _
                                    cMSGNOGenericMessage)
                End If
            End If
        Catch ex As Exception
            ' If turning the exception into messages fails as well, both exceptions are only
            ' traced and the method goes on to the final status message.
            Try
                ExceptionToMessage(ex, E_T_MESSAGE)
            Catch ex2 As Exception
                ' Just ignore second exception.
                BExTrace.WriteLine(ex)
                BExTrace.WriteLine(ex2)
            End Try
        End Try

        ' Set in use...
        If lSuccess = True Then
            ' Only a successful connection marks this object as in use, which affects
            ' RS_PREC_GET_SERVER_STATUS inside the worker.
            pInUse = True

            StringToMessage("Connection passed", _
                            E_T_MESSAGE, _
                            "S", _
                            cPrecalc, _
                            cMSGNOGenericMessage)
        Else
            StringToMessage("Connection not passed", _
                            E_T_MESSAGE, _
                            "E", _
                            cPrecalc, _
                            cMSGNOGenericMessage)
        End If
        BExTrace.WriteLine("RS_PREC_LAUNCH_EXCEL finished ")
    End Sub

    ''' <summary>
    ''' Clears log in the windows service.
    ''' </summary>
    ''' <param name="E_SUBRC">Indicates if the log was cleared successfully.</param>
    Protected Overrides Sub RS_PREC_INITIALIZE_LOG(ByRef E_SUBRC As RSBOOL)
        ' A new RSBOOL is returned on every call, whatever the caller passed.
        E_SUBRC = New RSBOOL
        Try
            Dim ServerName As String = Path.GetFileName([Assembly].GetEntryAssembly().Location)
            ' In the worker, clearing is delegated through the clearTrace event; otherwise the
            ' trace string is cleared in place.
            If ServerName = "BExPrecalcWorker.exe" Then
                RaiseEvent clearTrace()
            Else
                BExTrace.ClearTraceString()
            End If
            E_SUBRC.BOOL = cTrue
        Catch ex As Exception
            BExTrace.WriteLine(ex)
            E_SUBRC.BOOL = cFalse
        End Try
    End Sub

    ''' <summary>
    ''' <p>Stops the RFC server only if it is run without the windows service.</p>
    ''' </summary>
    Protected Overrides Sub RS_PREC_STOP_RFC_SERVER(ByVal IDUMMY As String)
        ' Only traces; the server keeps running.
        BExTrace.WriteLine("You can't stop me now, please stop the windows service.")
    End Sub

    ''' <summary>
    ''' Does the precalculation of a workbook, it alls the right Excel instance.
    ''' </summary>
    Protected Overrides Sub RS_PREC_PRECALCULATE( _
        ByVal i_jobname As String, _
        ByVal I_REQUESTEDTYPE As String, _
        ByVal I_SESSIONID As String, _
        ByVal I_TRANSPRINTER As String, _
        ByVal I_VARIANT As String, _
        ByRef C_T_BIN_FILE As RSRWBSTORETable, _
        ByRef E_T_MESSAGE As BICS_PROV_T_MESSAGE, _
        ByRef I_T_SERVERPROPERTIES As RRX_T_W3QUERY, _
        ByRef I_T_VAR As RSR_PREC_T_VAR, _
        ByRef I_T_WORKBOOKPROPERTIES As RRX_T_W3QUERY)
        ' Order matters: read the properties, write the input workbook to disk, wait for the
        ' connection, calculate, return the bytes, and always release the session afterwards.
        Try
            BExTrace.WriteLine("Calculation Request " & I_SESSIONID & " received for job '" & i_jobname & "'.")
            If E_T_MESSAGE Is Nothing Then
                E_T_MESSAGE = New BICS_PROV_T_MESSAGE
            End If

            ' FILE_EXTENSION and FILE_SIZE are stored on the session before the workbook is
            ' written, so PersistWorkbook can trim the last line to FILE_SIZE. A non-numeric
            ' FILE_SIZE makes CInt throw, which ends in the outer Catch.
            For Each Attr As RRX_S_W3QUERY In I_T_WORKBOOKPROPERTIES
                Select Case Attr.NAME
                    Case "FILE_EXTENSION"
                        psInstances(I_SESSIONID).Extension = Attr.VALUE
                    Case "FILE_SIZE"
                        psInstances(I_SESSIONID).FileSize = CInt(Attr.VALUE)
                End Select
            Next

            ' Throws if the target file already exists; that is caught below and C_T_BIN_FILE is
            ' set to Nothing.
            PersistWorkbook(psInstances(I_SESSIONID).FileName(), _
                            C_T_BIN_FILE, _
                            psInstances(I_SESSIONID).Extension, _
                            psInstances(I_SESSIONID).FileSize)

            ' Waits up to about 31 seconds, adding progress messages to E_T_MESSAGE.
            EnsureConnection(I_SESSIONID, _
                             E_T_MESSAGE)

            ' Without a connection the binary table is emptied (not set to Nothing) and Exit Try
            ' skips the calculation, but the release step after End Try still runs.
            If psInstances(I_SESSIONID).IsConnected() = False Then
                C_T_BIN_FILE.Clear()
                Exit Try
            End If

            Dim lMessage As String
            Dim lException As Exception

            lMessage = ""
            lException = Nothing
            ' Keeps an already-visible instance visible and shows it when this object's toggle is
            ' on.
            psInstances(I_SESSIONID).ExcelApp.Visible = pVisibleState Or _
                                                        psInstances(I_SESSIONID).ExcelApp.Visible

            ' Calculates the persisted file with the variant and the variables converted to an ADO
            ' DataTable; lException and lMessage are read afterwards on both paths.
            If psInstances(I_SESSIONID).Calculate( _
            psInstances(I_SESSIONID).FileName(), _
            I_VARIANT, _
            I_T_VAR.ToADODataTable(), _
            lException, _
            lMessage) = True Then

                ' The result bytes overwrite the caller's C_T_BIN_FILE, so the same table carries
                ' the workbook in and out.
                Dim lBytes As Byte() = psInstances(I_SESSIONID).GetBytes
                FillRSRWBSTORE(lBytes, C_T_BIN_FILE)

                ' Reports the exact byte count, since the last line of C_T_BIN_FILE is padded to
                ' 2886 bytes and only its CLUSTR holds the real length.
                Dim lAttr As New RRX_S_W3QUERY
                lAttr.NAME = "FILE_SIZE_NEW"
                lAttr.VALUE = lBytes.Length.ToString()
                I_T_WORKBOOKPROPERTIES.Add(lAttr)

                If lMessage <> "" Then
                    StringToMessage(lMessage, _
                                    E_T_MESSAGE, _
                                    "S", _
                                    cPrecalc, _
                                    cMSGNOGenericMessage)
                End If
            Else
                If lException IsNot Nothing Then
                    ExceptionToMessage(lException, _
                                        E_T_MESSAGE)
                End If
                If lMessage <> "" Then
                    StringToMessage(lMessage, _
                                    E_T_MESSAGE, _
                                    "E", _
                                    cPrecalc, _
                                    cMSGNOGenericMessage)
                End If

                StringToMessage("Precalclulation in thread " & _
                                Thread.CurrentThread.Name & _
                                "failed.", _
                                E_T_MESSAGE, _
                                "E", _
                                cPrecalc, _
                                cMSGNOGenericMessage)
                ' Failure returns Nothing rather than an empty table, unlike the no-connection
                ' path.
                C_T_BIN_FILE = Nothing
            End If

        Catch ex As Exception
            ExceptionToMessage(ex, E_T_MESSAGE)
            C_T_BIN_FILE = Nothing
        End Try
        ' Release by End Sub...
        Try
            ' Reached on every path, including Exit Try and caught exceptions, so the session's
            ' process, file and pool entry are always released.
            LeaveRS_PREC_PRECALCULATE(I_SESSIONID, _
                                     E_T_MESSAGE)
        Catch ex2 As Exception
            ' Ignore any exception in above call 
            BExTrace.WriteLine(ex2)
        End Try
        BExTrace.WriteLine("Calculation Request " & I_SESSIONID & " finished in job '" & i_jobname & "'.")
    End Sub
    ''' <summary>
    ''' Polls once per second while i is 0 to 30, so at most 31 waits, each logging message 003 with
    ''' the session id and attempt count. Adding to c_t_message changes the caller's table even
    ''' though it is passed ByVal.
    ''' </summary>
    Private Sub EnsureConnection( _
        ByVal iSessionid As String, _
        ByVal c_t_message As BICS_PROV_T_MESSAGE)

        Dim i As Integer

        ' If not immediately connected, wait a bit.
        While psInstances(iSessionid).IsConnected() = False And i <= 30
            Thread.Sleep(1000)

            Dim lMessage As New BICS_PROV_MESSAGE
            i = i + 1
            lMessage.MSGNO = "003"
            lMessage.MSGTY = "I" ' Info...
            lMessage.MSGV1 = iSessionid
            lMessage.MSGV2 = i.ToString()
            c_t_message.Add(lMessage)
        End While

        ' Still not connected, error log it.
        If psInstances(iSessionid).IsConnected() = False Then
            Dim lMessage As New BICS_PROV_MESSAGE
            i = i + 1
            lMessage.MSGNO = "004"
            lMessage.MSGTY = "E" ' Error...
            lMessage.MSGV1 = iSessionid

            c_t_message.Add(lMessage)
        End If
    End Sub


    Private Sub LeaveRS_PREC_PRECALCULATE(ByVal i_SESSIONID As String, _
                                         ByVal E_T_MESSAGE As BICS_PROV_T_MESSAGE)
        Try
            BExTrace.WriteLine("LeaveRS_PREC_PRECALULATE1")

            ' A missing session only traces and returns, so calling this twice for one session
            ' does no harm here.
            Dim ExcelObject As BexExcelPrecDll = psInstances(i_SESSIONID)

            If ExcelObject Is Nothing Then
                BExTrace.WriteLine("No Instance found!")
                Return
            End If

            ' The Excel process is ended before its file is deleted, and the pool entry is
            ' released last.
            ExcelObject.KillProc()
            ExcelObject.DeleteFile()
            psInstances.Release(i_SESSIONID)

            Dim ServerName As String = Path.GetFileName([Assembly].GetEntryAssembly().Location)

            ' In the worker, the instance is locked at once so status calls report busy, and
            ' shutdown runs on a separate thread so this RFC call can still return.
            If ServerName = "BExPrecalcWorker.exe" Then
                pLockedInstance = True
                Dim lThread As Thread
                lThread = New Thread(AddressOf Me.killMeAsync)
                lThread.Start()
            End If
        Catch ex2 As Exception
            BExTrace.WriteLine(ex2)
            ExceptionToMessage(ex2, E_T_MESSAGE)
        End Try
    End Sub

    ''' <summary>
    ''' Raises stopHost, waits 20 seconds, stops this server, then kills the whole process, which
    ''' ends every thread in it.
    ''' </summary>
    Private Sub killMeAsync()
        Trace.WriteLine("killmeAsync: Entry")
        RaiseEvent stopHost()
        Thread.Sleep(20000)
        Me.Stop()
        Trace.WriteLine("killmeAsync: before Kill")
        Process.GetCurrentProcess().Kill()
    End Sub

    ''' <summary>
    ''' Gets the current log.
    ''' </summary>
    ''' <param name="E_LOG">Log to be returned.</param>
    Protected Overrides Sub RS_PREC_GET_CURRENT_LOG(ByRef E_LOG As String)
        Try
            ' On failure E_LOG keeps whatever it held; the exception is only traced.
            E_LOG = BExTrace.TraceString
        Catch ex As Exception
            BExTrace.WriteLine(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Toggles whether the Excel instances are made visible during the precalculation.
    ''' </summary>
    Public Sub ToggleVisibleState()
        ' Affects only calculations served by this server object, since pVisibleState is an
        ' instance field.
        pVisibleState = Not pVisibleState
    End Sub


#Region "Exceptions"

    ''' <summary>
    ''' Adds a header message 001 with no variables, then the full ToString, the Message and the
    ''' StackTrace, each split into lines. Line feeds are turned into carriage returns first, so a
    ''' CR LF pair yields an empty entry, which produces no message.
    ''' </summary>
    Private Shared Sub ExceptionToMessage( _
    ByVal iException As Exception, _
    ByVal C_T_MESSAGE As BICS_PROV_T_MESSAGE)
        Dim lMessage As New BICS_PROV_MESSAGE
        lMessage.MSGID = cPrecalc
        lMessage.MSGNO = cMSGNOUnhandledException
        lMessage.MSGTY = "E"
        C_T_MESSAGE.Add(lMessage)

        StringToMessage(iException.ToString.Replace(ControlChars.Lf, ControlChars.Cr).Split(ControlChars.Cr), _
                        C_T_MESSAGE, _
                        "E", _
                        cPrecalc, _
                        cMSGNOGenericMessage)
        StringToMessage(iException.Message.Replace(ControlChars.Lf, ControlChars.Cr).Split(ControlChars.Cr), _
                        C_T_MESSAGE, _
                        "E", _
                        cPrecalc, _
                        cMSGNOGenericMessage)
        StringToMessage(iException.StackTrace.Replace(ControlChars.Lf, ControlChars.Cr).Split(ControlChars.Cr), _
                        C_T_MESSAGE, _
                        "E", _
                        cPrecalc, _
                        cMSGNOGenericMessage)
    End Sub

    Private Shared Sub StringToMessage( _
    ByVal iString As String, _
    ByVal C_T_MESSAGE As BICS_PROV_T_MESSAGE, _
    ByVal iType As String, _
    ByVal iId As String, _
    ByVal iNo As String)

        Dim i As Integer
        Dim lMessage As BICS_PROV_MESSAGE
        ' Each line is cut into 50-character pieces, the MSGV field width, packed two per message.
        ' For a 120-character line: i=0 has 100 < 120, so MSGV1 gets 0-49 and MSGV2 gets 50-99,
        ' and i becomes 100; at i=100 neither test holds, so MSGV1 gets the last 20 characters.
        ' That makes 2 messages.
        For Each lLine As String In iString.Split(ControlChars.Cr)
            ' Drops stray line feeds so none end up inside a message variable.
            Dim lText As String = lLine.Replace(vbLf, "")
            i = 0

            While i < lText.Length
                lMessage = New BICS_PROV_MESSAGE
                lMessage.MSGTY = iType
                lMessage.MSGID = iId
                lMessage.MSGNO = iNo
                ' Both fields are filled only when more than 100 characters remain; exactly 100
                ' remaining gives two messages with MSGV1 only. Empty lines produce no message.
                If i + 100 < lText.Length Then
                    lMessage.MSGV1 = lText.Substring(i, 50)
                    lMessage.MSGV2 = lText.Substring(i + 50, 50)
                    i = i + 50
                Else
                    If i + 50 < lText.Length Then
                        lMessage.MSGV1 = lText.Substring(i, 50)
                    Else
                        lMessage.MSGV1 = lText.Substring(i)
                    End If
                End If
                i = i + 50

                C_T_MESSAGE.Add(lMessage)
            End While
        Next
    End Sub

    Private Shared Sub StringToMessage( _
    ByVal iString As String(), _
    ByVal C_T_MESSAGE As BICS_PROV_T_MESSAGE, _
    ByVal iType As String, _
    ByVal iId As String, _
    ByVal iNo As String)

        ' Each array element goes through the single-string overload, so one element can still
        ' become several messages.
        For Each lString As String In iString
            StringToMessage(lString, _
                            C_T_MESSAGE, _
                            iType, _
                            iId, _
                            iNo)
        Next
    End Sub
#End Region

#Region "Entry Point for server"
    ''' <summary>
    ''' Main just starts the server instance. When used before creating new object, dispose old instance.
    ''' </summary>
    ''' <param name="Args">Arguments e.g. system number and gateway and gateway service which are fix in this example</param>
    Public Shared Sub Main(ByVal Args As String())
        ' All server objects are built on this single host, so Start, Stop, Pause and Continue act
        ' on all of them together.
        Dim Host As New SAPServerHost
        Dim ind As Integer = 0

        ' The test comes after the increment, so objects 0 to 3 are created, four in all. They are
        ' not kept in local variables; each is handed the host in its constructor.
        Do
            Console.WriteLine("Create RFC Server BExPreCalcRFCServerImpl instance {0}", ind)
            'avoid value "nothing" is not thrown after host.stop (.net bug)
            Dim Server As New BExPreCalcRFCServerImpl(Args, Host)
            ind = ind + 1

        Loop While (ind <= 3)

        ' If Start fails, the message is shown and the program waits for Enter before returning.
        Try
            Console.WriteLine("Start RFC Server BExPreCalcRFCServerImpl instances")
            Host.Start()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Console.WriteLine("Hit RETURN to exit!")
            Console.ReadLine()
            Exit Sub
        End Try
        Console.WriteLine("To stop BExPreCalcRFCServerImpl, please enter Stop!")
        Dim result As String = ""
        ' Commands must match exactly and are case-sensitive; anything else is ignored. Only
        ' "Exit" ends the loop; "Stop" stops the host but keeps reading commands.
        Do
            result = Console.ReadLine()
            ' No command can come once the input has ended: serve on without reading.
            If result Is Nothing Then Thread.Sleep(Timeout.Infinite)
            Select Case result
                Case "Stop"
                    Host.Stop()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances stopped.")
                Case "Start"
                    Host.Start()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances started.")
                Case "Pause"
                    Host.Pause()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances paused.")
                Case "Continue"
                    Host.Continue()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances resumed.")
                Case "Clear"
                    Host.RemoveAllSAPServers()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances stopped and removed.")
                Case "Exit"
                    Host.Stop()
                    Console.WriteLine("All BExPreCalcRFCServerImpl instances stopped and program exits.")
            End Select

        Loop Until result = "Exit"
    End Sub


#End Region


    ''' <summary>
    ''' Walks the shared pool, so it ends the Excel processes of every session in the process, not
    ''' just this object's; Nothing entries are skipped, and nothing is released from the pool.
    ''' </summary>
    Public Sub DoStop()
        For Each i As BexExcelPrecDll In psInstances
            If Not i Is Nothing Then
                i.KillProc()
            End If
        Next
    End Sub
End Class


''' <summary>
''' Structure to return error message back to calling ABAP function module.
''' </summary>
<Serializable(), RfcStructureAttribute(AbapName:="BICS_PROV_MESSAGE", _
Length:=448, Length2:=892)> _
Public Class BICS_PROV_MESSAGE
    Inherits SAPStructure

    ''' <summary>
    ''' Context ID
    ''' </summary>
    Private _CONTEXT_ID As Integer

    ''' <summary>
    ''' Offsets chain by length: 0+4 gives MSGTY at 4, then MSGID at 5, MSGNO at 25, MSGV1 at 28,
    ''' and TEXT ends at 228+220=448, the structure Length. The Length2/Offset2 pair follows the
    ''' same chain with doubled character fields, ending at 452+440=892, so any field change must
    ''' shift every later offset in both columns.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CONTEXT_ID", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="CONTEXT_ID", RfcType:=RFCTYPE.RFCTYPE_INT, Length:=4, Length2:=4, _
    Offset:=0, Offset2:=0)> _
    Public Property CONTEXT_ID() As Integer
        Get
            Return _CONTEXT_ID
        End Get
        Set(ByVal value As Integer)
            _CONTEXT_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Message type: S Success, E Error, W Warning, I Info, A Abort
    ''' </summary>
    Private _MSGTY As String

    <System.Xml.Serialization.XmlElementAttribute("MSGTY", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="MSGTY", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=1, Length2:=2, _
    Offset:=4, Offset2:=4)> _
    Public Property MSGTY() As String
        Get
            Return _MSGTY
        End Get
        Set(ByVal value As String)
            _MSGTY = value
        End Set
    End Property

    ''' <summary>
    ''' Message Class
    ''' </summary>
    Private _MSGID As String
    <System.Xml.Serialization.XmlElementAttribute("MSGID", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="MSGID", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=20, Length2:=40, _
    Offset:=5, Offset2:=6)> _
    Public Property MSGID() As String
        Get
            Return _MSGID
        End Get
        Set(ByVal value As String)
            _MSGID = value
        End Set
    End Property

    ''' <summary>
    ''' Message Number
    ''' </summary>
    Private _MSGNO As String
    ''' <summary>
    ''' The three-digit codes "001" to "004" used in this file fit this three-place numeric field.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MSGNO", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="MSGNO", RfcType:=RFCTYPE.RFCTYPE_NUM, Length:=3, Length2:=6, _
    Offset:=25, Offset2:=46)> _
    Public Property MSGNO() As String
        Get
            Return _MSGNO
        End Get
        Set(ByVal value As String)
            _MSGNO = value
        End Set
    End Property

    ''' <summary>
    ''' Message variable 1
    ''' </summary>
    Private _MSGV1 As String

    ''' <summary>
    ''' The 50-character width is why StringToMessage cuts text into 50-character pieces.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MSGV1", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="MSGV1", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=50, Length2:=100, _
    Offset:=28, Offset2:=52)> _
    Public Property MSGV1() As String
        Get
            Return _MSGV1
        End Get
        Set(ByVal value As String)
            _MSGV1 = value
        End Set
    End Property

    ''' <summary>
    ''' Message variable 2
    ''' </summary>
    Private _MSGV2 As String
    <System.Xml.Serialization.XmlElementAttribute("MSGV2", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="MSGV2", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=50, Length2:=100, _
    Offset:=78, Offset2:=152)> _
    Public Property MSGV2() As String
        Get
            Return _MSGV2
        End Get
        Set(ByVal value As String)
            _MSGV2 = value
        End Set
    End Property

    ''' <summary>
    ''' Message variable 3
    ''' </summary>
    Private _MSGV3 As String
    <System.Xml.Serialization.XmlElementAttribute("MSGV3", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="MSGV3", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=50, Length2:=100, _
    Offset:=128, Offset2:=252)> _
    Public Property MSGV3() As String
        Get
            Return _MSGV3
        End Get
        Set(ByVal value As String)
            _MSGV3 = value
        End Set
    End Property

    ''' <summary>
    ''' Message variable 4
    ''' </summary>
    Private _MSGV4 As String
    <System.Xml.Serialization.XmlElementAttribute("MSGV4", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="MSGV4", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=50, Length2:=100, _
   Offset:=178, Offset2:=352)> _
    Public Property MSGV4() As String
        Get
            Return _MSGV4
        End Get
        Set(ByVal value As String)
            _MSGV4 = value
        End Set
    End Property

    ''' <summary>
    ''' Preformated Message Text Not NLS
    ''' </summary>
    Private _TEXT As String
    <System.Xml.Serialization.XmlElementAttribute("TEXT", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="TEXT", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=220, Length2:=440, _
    Offset:=228, Offset2:=452)> _
    Public Property TEXT() As String
        Get
            Return _TEXT
        End Get
        Set(ByVal value As String)
            _TEXT = value
        End Set
    End Property
End Class
End Namespace
