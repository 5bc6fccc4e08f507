Namespace com.sap.bi.et.precalculation
''' <summary>
''' The RFC server: the functions that the back-end system calls, implemented by BExPreCalcRFCServerImpl.
''' </summary>
Public MustInherit Class BExPreCalcRFCServer
    Inherits SAPServer

    ''' <summary>
    ''' The base constructor registers this instance with Host; the gateway host, service and
    ''' program id are read from the -g, -x and -a switches only when the host starts, so a missing
    ''' switch fails then, not here.
    ''' </summary>
    Public Sub New(ByVal Args As String(), ByVal Host As SAPServerHost)
        MyBase.New(Args, Host)
    End Sub

    ''' <summary>
    ''' An incoming call is answered only by a non-public method whose base definition is abstract,
    ''' so only the MustOverride subs declared here can be called and any other root element gets
    ''' 404.
    ''' </summary>
    Protected MustOverride Sub RS_PREC_GET_SERVER_STATUS(ByRef E_S_STATE As RSR_S_PREC_STATE)

    ''' <summary>
    ''' Each parameter is read from the child element of the same name, so names are part of the
    ''' call's format; only ByRef parameters are written back into the answer, and a table that the
    ''' call omits arrives as an empty table.
    ''' </summary>
    Protected MustOverride Sub RS_PREC_OPEN_HUB(ByVal I_FILENAME As String, ByRef E_SUBRC As Integer, ByRef I_T_DATA As RSBO_S_CHARLINETable)

    Protected MustOverride Sub RS_PREC_LAUNCH_EXCEL(ByVal GWHOST As String, _
                                                    ByVal GWSERVICE As String, _
                                                    ByVal JOBNAME As String, _
                                                    ByVal NEWVERSION As String, _
                                                    ByVal SESSIONID As String, _
                                                    ByVal SYSNO As String, _
                                                    ByVal USER As String, _
                                                    ByRef E_T_MESSAGE As BICS_PROV_T_MESSAGE)

    Protected MustOverride Sub RS_PREC_INITIALIZE_LOG(ByRef E_SUBRC As RSBOOL)

    Protected MustOverride Sub RS_PREC_STOP_RFC_SERVER(ByVal IDUMMY As String)

    ''' <summary>
    ''' XML names are case-sensitive, so the job name must be sent as lower-case i_jobname;
    ''' C_T_BIN_FILE carries the workbook rows in and the precalculated rows out.
    ''' </summary>
    Protected MustOverride Sub RS_PREC_PRECALCULATE( _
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

    Protected MustOverride Sub RS_PREC_GET_CURRENT_LOG(ByRef E_LOG As String)
End Class
End Namespace
