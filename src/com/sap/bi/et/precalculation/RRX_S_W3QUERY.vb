' Maps the RRX_S_W3QUERY structure as a name/value pair of fixed-width character fields, and wraps
' a list of such pairs in the RRX_T_W3QUERY table. Each field's attribute places it by offset
' within the record, with a second length and offset for the wider layout. The table class passes
' its members to the inherited List, casting reads to the row type.
Imports SAP.Connector
Imports SAP.Connector.RfcStructureAttribute
Imports SAP.Connector.RfcFieldAttribute
Imports SAP.Connector.RFCTYPE
Imports System.Xml.Serialization
Imports System.Xml.Schema
Namespace com.sap.bi.et.precalculation
''' <summary>
''' The lengths add up: NAME takes 30 and VALUE 250, giving 280. In the second layout each doubles,
''' 60 plus 500, giving 560.
''' </summary>
<RfcStructureAttribute(AbapName:="RRX_S_W3QUERY", Length:=280, Length2:=560), [Serializable]> _
Public Class RRX_S_W3QUERY
  Inherits SAPStructure

  Private _NAME As String
  <RfcFieldAttribute(AbapName:="NAME", RfcType:=RFCTYPE_CHAR, Length:=30, Length2:=60, Offset:=0, Offset2:=0), XmlElement(ElementName:="NAME", Form:=XmlSchemaForm.Unqualified)> _
  Public Property NAME() As String
    Get
      Return _NAME
    End Get
    Set(ByVal Value As String)
      _NAME = Value
    End Set
  End Property

  Private _VALUE As String
  <RfcFieldAttribute(AbapName:="VALUE", RfcType:=RFCTYPE_CHAR, Length:=250, Length2:=500, Offset:=30, Offset2:=60), XmlElement(ElementName:="VALUE", Form:=XmlSchemaForm.Unqualified)> _
  Public Property VALUE() As String
    Get
      Return _VALUE
    End Get
    Set(ByVal newValue As String)
      _VALUE = newValue
    End Set
  End Property


End Class

<Serializable()> _
Public Class RRX_T_W3QUERY
  Inherits SAPTable

  Public Overloads Overrides Function GetElementType() As System.Type
    Return GetType(RRX_S_W3QUERY)
  End Function

  Public Overloads Overrides Function CreateNewRow() As Object
    Return New RRX_S_W3QUERY
  End Function

  Default Public Property Item(ByVal Index As Integer) As RRX_S_W3QUERY
    Get
      ' An entry of another type in the list makes this CType throw rather than return Nothing.
      Return CType(Me.List(Index), RRX_S_W3QUERY)
    End Get
    Set(ByVal value As RRX_S_W3QUERY)
      Me.List(Index) = value
    End Set
  End Property

  Public Function Add(ByVal Value As RRX_S_W3QUERY) As Integer
    Return Me.List.Add(Value)
  End Function

  Public Sub Insert(ByVal Index As Integer, ByVal Value As RRX_S_W3QUERY)
    Me.List.Insert(Index, Value)
  End Sub

  Public Function IndexOf(ByVal Value As RRX_S_W3QUERY) As Integer
    Return Me.List.IndexOf(Value)
  End Function

  Public Function Contains(ByVal Value As RRX_S_W3QUERY) As Boolean
    Return Me.List.Contains(Value)
  End Function

  Public Sub Remove(ByVal Value As RRX_S_W3QUERY)
    Me.List.Remove(Value)
  End Sub

  Public Overloads Sub CopyTo(ByVal Array() As RRX_S_W3QUERY, ByVal Index As Integer)
    Me.List.CopyTo(Array, Index)
  End Sub

End Class
End Namespace
