' Stand-in for Excel, the spreadsheet program: a host program that is not rebuilt here. CreateObject("Excel.Application")
' makes this class through its ProgId. It has only what the program calls: a workbook opens an
' existing file, and refreshing, saving and closing it leave the file as it is.
Namespace Excel
    <ProgId("Excel.Application")> _
    Public Class Application
        Public Property Visible() As Boolean
        Public ReadOnly Property Workbooks() As New Workbooks

        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(ByVal Filename As String) As Workbook
            If Not File.Exists(Filename) Then Throw New FileNotFoundException("Excel cannot find " & Filename & ".", Filename)
            Return New Workbook
        End Function
    End Class

    Public Class Workbook
        Public Sub RefreshAll()
        End Sub

        Public Sub Save()
        End Sub

        Public Sub Close()
        End Sub
    End Class
End Namespace
