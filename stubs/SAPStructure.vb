' Stand-in for the structure base class of the connector (SAP.Connector), the maker's outside code
' that no registry serves. A structure travels as XmlSerializer writes it.
Namespace SAP.Connector
    <Serializable()> _
    Public MustInherit Class SAPStructure
    End Class
End Namespace
