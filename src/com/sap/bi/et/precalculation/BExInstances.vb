Namespace com.sap.bi.et.precalculation
''' <summary>
''' The Excel instances of the sessions, one for each session and at most cMaxInstances at a time.
''' </summary>
Public Class BExInstances
    Implements IEnumerable

    Private Const cMaxInstances As Integer = 3
    Private ReadOnly pInstances As New Dictionary(Of String, BexExcelPrecDll)

    ''' <summary>
    ''' Gives the session an Excel instance with the lowest free number; a session that has one keeps it.
    ''' </summary>
    Public Sub Add(ByVal iSessionId As String)
        SyncLock pInstances
            If pInstances.ContainsKey(iSessionId) Then Return
            If pInstances.Count >= cMaxInstances Then
                Throw New System.Exception("All " & cMaxInstances & " Excel instances are in use.")
            End If
            Dim lNumber As Integer = 1
            While pInstances.Values.Any(Function(lInstance) lInstance.Number = lNumber)
                lNumber = lNumber + 1
            End While
            pInstances.Add(iSessionId, New BexExcelPrecDll(lNumber))
        End SyncLock
    End Sub

    ''' <summary>
    ''' The Excel instance of the session, Nothing for an unknown session.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal iSessionId As String) As BexExcelPrecDll
        Get
            Dim lInstance As BexExcelPrecDll = Nothing
            SyncLock pInstances
                pInstances.TryGetValue(iSessionId, lInstance)
            End SyncLock
            Return lInstance
        End Get
    End Property

    Public Sub Release(ByVal iSessionId As String)
        SyncLock pInstances
            pInstances.Remove(iSessionId)
        End SyncLock
    End Sub

    Public Function getFreeInstances() As Integer
        SyncLock pInstances
            Return cMaxInstances - pInstances.Count
        End SyncLock
    End Function

    ''' <summary>
    ''' "01" (busy) while at least one instance is in use, else "00" (free).
    ''' </summary>
    Public Function getState() As String
        If getFreeInstances() < cMaxInstances Then Return "01"
        Return "00"
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        SyncLock pInstances
            Return pInstances.Values.ToList().GetEnumerator()
        End SyncLock
    End Function
End Class
End Namespace
