Namespace com.sap.bi.et.precalculation
''' <summary>
''' Keeps the files that the server wrote; those still there are deleted when the process exits.
''' </summary>
Public Class BExFileUtilities
    Private Shared ReadOnly psFiles As New List(Of String)

    Shared Sub New()
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf DeleteFiles
    End Sub

    Public Shared Sub AddFile(ByVal iFilename As String)
        SyncLock psFiles
            psFiles.Add(iFilename)
        End SyncLock
    End Sub

    Private Shared Sub DeleteFiles(ByVal sender As Object, ByVal e As EventArgs)
        SyncLock psFiles
            For Each lFile As String In psFiles
                If File.Exists(lFile) Then File.Delete(lFile)
            Next
        End SyncLock
    End Sub
End Class
End Namespace
