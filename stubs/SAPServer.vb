' Stand-in for the server base class of the connector (SAP.Connector), the maker's outside code
' that no registry serves. The back-end system's calls arrive as HTTP POSTs (see SAPServerHost);
' each instance takes them on its own thread, one at a time, and answers them by calling its
' function of the same name.
Namespace SAP.Connector
    Public MustInherit Class SAPServer
        Private ReadOnly pArgs As String()
        Private ReadOnly pHost As SAPServerHost
        Private pThread As Thread

        Public Sub New(ByVal Args As String(), ByVal Host As SAPServerHost)
            pArgs = Args
            pHost = Host
            Host.Add(Me)
        End Sub

        ''' <summary>
        ''' http://gateway host:gateway service/program id/ from the arguments -a, -g and -x.
        ''' </summary>
        Friend ReadOnly Property Prefix() As String
            Get
                Dim lProgramId As String = Argument("-a", "program id")
                Return "http://" & Argument("-g", "gateway host") & ":" & Argument("-x", "gateway service") & "/" & lProgramId & "/"
            End Get
        End Property

        Private Function Argument(ByVal iSwitch As String, ByVal iMeaning As String) As String
            For Each lArg As String In pArgs
                If lArg.StartsWith(iSwitch) AndAlso lArg.Length > iSwitch.Length Then Return lArg.Substring(iSwitch.Length)
            Next
            Throw New ArgumentException("Missing argument " & iSwitch & "<" & iMeaning & ">.")
        End Function

        Friend Sub Start()
            pThread = New Thread(AddressOf Run)
            pThread.IsBackground = True
            pThread.Start()
        End Sub

        ''' <summary>
        ''' Ends this instance's taking of calls; a call it is answering is finished first.
        ''' </summary>
        Public Sub [Stop]()
            pThread = Nothing
        End Sub

        Private Sub Run()
            Dim lContext As HttpListenerContext = Nothing
            Do While pThread Is Thread.CurrentThread
                If pHost.Calls.TryTake(lContext, 200) Then
                    pHost.Running.WaitOne()
                    Answer(lContext)
                End If
            Loop
        End Sub

        ''' <summary>
        ''' The body's root element names the function, its children the parameters. The answer holds
        ''' every ByRef parameter after the call.
        ''' </summary>
        Private Sub Answer(ByVal iContext As HttpListenerContext)
            Dim lResponse As HttpListenerResponse = iContext.Response
            Try
                Dim lRequest As New XmlDocument
                lRequest.Load(iContext.Request.InputStream)
                Dim lMethod As MethodInfo = Me.GetType().GetMethod(lRequest.DocumentElement.Name, _
                                                                   BindingFlags.Instance Or BindingFlags.NonPublic)
                If lMethod Is Nothing OrElse Not lMethod.GetBaseDefinition().IsAbstract Then
                    lResponse.StatusCode = 404
                    Exit Try
                End If
                Dim lParameters As ParameterInfo() = lMethod.GetParameters()
                Dim lValues(lParameters.Length - 1) As Object
                Dim lSerializers(lParameters.Length - 1) As XmlSerializer
                For i As Integer = 0 To lParameters.Length - 1
                    Dim lType As Type = lParameters(i).ParameterType
                    If lType.IsByRef Then lType = lType.GetElementType()
                    lSerializers(i) = New XmlSerializer(lType, New XmlRootAttribute(lParameters(i).Name))
                    Dim lNode As XmlElement = lRequest.DocumentElement(lParameters(i).Name)
                    If lNode IsNot Nothing Then
                        lValues(i) = lSerializers(i).Deserialize(New XmlNodeReader(lNode))
                    ElseIf GetType(SAPTable).IsAssignableFrom(lType) Then
                        lValues(i) = Activator.CreateInstance(lType)
                    End If
                Next
                Try
                    lMethod.Invoke(Me, lValues)
                Catch ex As TargetInvocationException
                    Throw ex.InnerException
                End Try
                Dim lNamespaces As New XmlSerializerNamespaces
                lNamespaces.Add("", "")
                Dim lSettings As New XmlWriterSettings
                lSettings.OmitXmlDeclaration = True
                lSettings.Encoding = New Text.UTF8Encoding(False)
                Dim lAnswer As New MemoryStream
                Using lWriter As XmlWriter = XmlWriter.Create(lAnswer, lSettings)
                    lWriter.WriteStartElement(lMethod.Name)
                    For i As Integer = 0 To lParameters.Length - 1
                        If lParameters(i).ParameterType.IsByRef Then lSerializers(i).Serialize(lWriter, lValues(i), lNamespaces)
                    Next
                    lWriter.WriteEndElement()
                End Using
                lResponse.ContentType = "text/xml"
                lResponse.OutputStream.Write(lAnswer.ToArray(), 0, CInt(lAnswer.Length))
            Catch ex As Exception
                lResponse.StatusCode = 500
                Dim lBytes As Byte() = Text.Encoding.UTF8.GetBytes(ex.Message)
                lResponse.OutputStream.Write(lBytes, 0, lBytes.Length)
            End Try
            lResponse.Close()
        End Sub
    End Class
End Namespace
