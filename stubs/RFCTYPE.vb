' Stand-in for the RFCTYPE enumeration of the connector (SAP.Connector), the maker's outside code
' that no registry serves: only the members that the structures name.
Namespace SAP.Connector
    Public Enum RFCTYPE
        RFCTYPE_CHAR
        RFCTYPE_NUM
        RFCTYPE_BYTE
        RFCTYPE_INT
        RFCTYPE_INT2
    End Enum
End Namespace
