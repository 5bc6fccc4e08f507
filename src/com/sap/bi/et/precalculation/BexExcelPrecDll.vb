Namespace com.sap.bi.et.precalculation
''' <summary>
''' One Excel instance: starts Excel for a session and precalculates the session's workbook in it.
''' </summary>
Public Class BexExcelPrecDll
    Public ReadOnly Number As Integer
    Public ExcelApp As Object
    Public Extension As String = "xls"
    Public FileSize As Integer
    Private pSessionId As String

    Public Sub New(ByVal iNumber As Integer)
        Number = iNumber
    End Sub

    ''' <summary>
    ''' Starts Excel for the session unless it runs already.
    ''' </summary>
    ''' <param name="TextResult">Whom the instance serves, or the error.</param>
    Public Function InitConnection(ByVal SYSNO As String, _
                                   ByVal USER As String, _
                                   ByVal GWSERVICE As String, _
                                   ByVal GWHOST As String, _
                                   ByVal SESSIONID As String, _
                                   ByVal NEWVERSION As String, _
                                   ByRef TextResult As String) As Boolean
        Try
            pSessionId = SESSIONID
            If Not IsConnected() Then
                ExcelApp = CreateObject("Excel.Application")
            End If
            TextResult = "Excel instance " & Number & " serves session " & SESSIONID & " of system " & SYSNO & _
                         " and user " & USER & " through gateway " & GWHOST & ":" & GWSERVICE & "."
            Return True
        Catch ex As Exception
            TextResult = "Excel instance " & Number & " failed to start: " & ex.Message
            Return False
        End Try
    End Function

    Public Function IsConnected() As Boolean
        Return ExcelApp IsNot Nothing
    End Function

    ''' <summary>
    ''' The session's workbook in the temp folder.
    ''' </summary>
    Public Function FileName() As String
        Return Path.Combine(Path.GetTempPath(), pSessionId & "." & Extension)
    End Function

    ''' <summary>
    ''' Opens the workbook in Excel, refreshes, saves and closes it.
    ''' </summary>
    ''' <param name="oMessage">The variant and the variables that were used.</param>
    Public Function Calculate(ByVal iFile As String, _
                              ByVal iVariant As String, _
                              ByVal iVariables As DataTable, _
                              ByRef oException As Exception, _
                              ByRef oMessage As String) As Boolean
        Try
            Dim lWorkbook As Object = ExcelApp.Workbooks.Open(iFile)
            lWorkbook.RefreshAll()
            lWorkbook.Save()
            lWorkbook.Close()
            oMessage = "Workbook precalculated with variant '" & iVariant & "'"
            For Each lVariable As DataRow In iVariables.Rows
                oMessage = oMessage & ", " & lVariable("VNAM") & " = '" & lVariable("LOW") & "'"
            Next
            Return True
        Catch ex As Exception
            oException = ex
            Return False
        End Try
    End Function

    Public Function GetBytes() As Byte()
        Return File.ReadAllBytes(FileName())
    End Function

    Public Sub KillProc()
        If ExcelApp IsNot Nothing Then
            ExcelApp.Quit()
            ExcelApp = Nothing
        End If
    End Sub

    Public Sub DeleteFile()
        If File.Exists(FileName()) Then File.Delete(FileName())
    End Sub
End Class
End Namespace
