' Maps an eight-byte record of two fields, a two-digit CURRENT_ACTIVITY kept as text and a
' CURRENT_INSTANCES integer, through plain stored properties.
Imports SAP.Connector
Imports SAP.Connector.RfcStructureAttribute
Imports SAP.Connector.RfcFieldAttribute
Imports SAP.Connector.RFCTYPE
Imports System.Xml.Serialization
Imports System.Xml.Schema


Namespace com.sap.bi.et.precalculation
''' <summary>
''' Structure to store a queue state
''' </summary>
<RfcStructureAttribute(AbapName:="RSR_S_PREC_STATE", Length:=8, Length2:=8), [Serializable]> _
Public Class RSR_S_PREC_STATE
  Inherits SAPStructure

  ''' <summary>
  '''Current Progress of Queue Activity
  ''' </summary>
  Private _CURRENT_ACTIVITY As String
  ''' <summary>
  ''' The numeric-character value is held as a String, so a value read as 05 keeps its leading zero.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="CURRENT_ACTIVITY", RfcType:=RFCTYPE_NUM, Length:=2, Length2:=4, Offset:=0, Offset2:=0), XmlElement(ElementName:="CURRENT_ACTIVITY", Form:=XmlSchemaForm.Unqualified)> _
  Public Property CURRENT_ACTIVITY() As String
    Get
      Return _CURRENT_ACTIVITY
    End Get
    Set(ByVal Value As String)
      _CURRENT_ACTIVITY = Value
    End Set
  End Property

  ''' <summary>
  '''Instances Processed by the current activity
  ''' </summary>
  Private _CURRENT_INSTANCES As Integer
  <RfcFieldAttribute(AbapName:="CURRENT_INSTANCES", RfcType:=RFCTYPE_INT, Length:=4, Length2:=4, Offset:=4, Offset2:=4), XmlElement(ElementName:="CURRENT_INSTANCES", Form:=XmlSchemaForm.Unqualified)> _
  Public Property CURRENT_INSTANCES() As Integer
    Get
      Return _CURRENT_INSTANCES
    End Get
    Set(ByVal Value As Integer)
      _CURRENT_INSTANCES = Value
    End Set
  End Property

End Class
End Namespace
