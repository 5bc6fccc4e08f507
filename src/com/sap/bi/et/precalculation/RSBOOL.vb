' Wraps a single one-character BOOL field, two bytes in the second layout, held as a String; the
' code does not limit which character it may contain.
Imports SAP.Connector
Imports SAP.Connector.RfcStructureAttribute
Imports SAP.Connector.RfcFieldAttribute
Imports SAP.Connector.RFCTYPE
Imports System.Xml.Serialization
Imports System.Xml.Schema
Namespace com.sap.bi.et.precalculation
<RfcStructureAttribute(AbapName:="RSBOOL", Length:=1, Length2:=2), [Serializable]> _
Public Class RSBOOL
  Inherits SAPStructure

  Private _BOOL As String
  <RfcFieldAttribute(AbapName:="BOOL", RfcType:=RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=0, Offset2:=0), XmlElement(ElementName:="BOOL", Form:=XmlSchemaForm.Unqualified)> _
  Public Property BOOL() As String
    Get
      Return _BOOL
    End Get
    Set(ByVal Value As String)
      _BOOL = Value
    End Set
  End Property

End Class
End Namespace
