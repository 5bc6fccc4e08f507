' Stand-in for the layout attributes of the connector (SAP.Connector), the maker's outside code
' that no registry serves: they record the backend layout that the structures declare.
Namespace SAP.Connector
    <AttributeUsage(AttributeTargets.Class)> _
    Public Class RfcStructureAttribute
        Inherits Attribute
        Public AbapName As String
        Public Length As Integer
        Public Length2 As Integer
    End Class

    <AttributeUsage(AttributeTargets.Property)> _
    Public Class RfcFieldAttribute
        Inherits Attribute
        Public AbapName As String
        Public RfcType As RFCTYPE
        Public Length As Integer
        Public Length2 As Integer
        Public Offset As Integer
        Public Offset2 As Integer
    End Class
End Namespace
