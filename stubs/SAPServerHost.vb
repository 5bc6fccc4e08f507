' Stand-in for the server host of the connector (SAP.Connector), the maker's outside code that no
' registry serves. It listens with an HttpListener on each registered server's
' http://gateway host:gateway service/program id/ and hands every call to the server instances.
Namespace SAP.Connector
    Public Class SAPServerHost
        Friend ReadOnly Calls As New BlockingCollection(Of HttpListenerContext)
        Friend ReadOnly Running As New ManualResetEvent(True)
        Private ReadOnly pServers As New List(Of SAPServer)
        Private pListener As HttpListener

        Friend Sub Add(ByVal iServer As SAPServer)
            pServers.Add(iServer)
        End Sub

        ''' <summary>
        ''' Opens the listener and lets every server instance take calls.
        ''' </summary>
        Public Sub Start()
            If pListener IsNot Nothing Then Return
            Dim lListener As New HttpListener
            For Each lServer As SAPServer In pServers
                If Not lListener.Prefixes.Contains(lServer.Prefix) Then lListener.Prefixes.Add(lServer.Prefix)
            Next
            lListener.Start()
            pListener = lListener
            Dim lAccept As New Thread(Sub() Accept(lListener))
            lAccept.IsBackground = True
            lAccept.Start()
            For Each lServer As SAPServer In pServers
                lServer.Start()
            Next
        End Sub

        Private Sub Accept(ByVal iListener As HttpListener)
            Try
                Do
                    Calls.Add(iListener.GetContext())
                Loop
            Catch ex As Exception
                ' The listener was closed by Stop.
            End Try
        End Sub

        ''' <summary>
        ''' Closes the listener; the server instances take no more calls.
        ''' </summary>
        Public Sub [Stop]()
            For Each lServer As SAPServer In pServers
                lServer.Stop()
            Next
            If pListener IsNot Nothing Then pListener.Close()
            pListener = Nothing
        End Sub

        ''' <summary>
        ''' Holds new calls until Continue.
        ''' </summary>
        Public Sub Pause()
            Running.Reset()
        End Sub

        Public Sub [Continue]()
            Running.Set()
        End Sub

        Public Sub RemoveAllSAPServers()
            [Stop]()
            pServers.Clear()
        End Sub
    End Class
End Namespace
