' Maps a structure that holds one fixed-width text line of 1024 characters, 2048 bytes in the
' second layout, and wraps a list of such lines in RSBO_S_CHARLINETable. The table gives its
' SAPTable base the line type and a blank line, and passes its typed members to the inherited
' List.
Imports SAP.Connector
Imports SAP.Connector.RfcStructureAttribute
Imports SAP.Connector.RfcFieldAttribute
Imports SAP.Connector.RFCTYPE
Imports System.Xml.Serialization
Imports System.Xml.Schema
Namespace com.sap.bi.et.precalculation
<RfcStructureAttribute(AbapName:="RSBO_S_CHARLINE", Length:=1024, Length2:=2048), [Serializable]> _
Public Class RSBO_S_CHARLINE
  Inherits SAPStructure

  Private _LINE As String
  ''' <summary>
  ''' LINE is the record's only field: it starts at 0 and spans the full length, so the field size
  ''' and the structure size must change together.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="LINE", RfcType:=RFCTYPE_CHAR, Length:=1024, Length2:=2048, Offset:=0, Offset2:=0), XmlElement(ElementName:="LINE", Form:=XmlSchemaForm.Unqualified)> _
  Public Property LINE() As String
    Get
      Return _LINE
    End Get
    Set(ByVal Value As String)
      _LINE = Value
    End Set
  End Property

End Class

<Serializable()> _
Public Class RSBO_S_CHARLINETable
  Inherits SAPTable

  Public Overloads Overrides Function GetElementType() As System.Type
    Return GetType(RSBO_S_CHARLINE)
  End Function

  Public Overloads Overrides Function CreateNewRow() As Object
    Return New RSBO_S_CHARLINE
  End Function

  Default Public Property Item(ByVal Index As Integer) As RSBO_S_CHARLINE
    Get
      ' An entry of another type makes CType throw rather than return Nothing.
      Return CType(Me.List(Index), RSBO_S_CHARLINE)
    End Get
    Set(ByVal value As RSBO_S_CHARLINE)
      Me.List(Index) = value
    End Set
  End Property

  Public Function Add(ByVal Value As RSBO_S_CHARLINE) As Integer
    Return Me.List.Add(Value)
  End Function

  Public Sub Insert(ByVal Index As Integer, ByVal Value As RSBO_S_CHARLINE)
    Me.List.Insert(Index, Value)
  End Sub

  Public Function IndexOf(ByVal Value As RSBO_S_CHARLINE) As Integer
    Return Me.List.IndexOf(Value)
  End Function

  Public Function Contains(ByVal Value As RSBO_S_CHARLINE) As Boolean
    Return Me.List.Contains(Value)
  End Function

  Public Sub Remove(ByVal Value As RSBO_S_CHARLINE)
    Me.List.Remove(Value)
  End Sub

  Public Overloads Sub CopyTo(ByVal Array() As RSBO_S_CHARLINE, ByVal Index As Integer)
    Me.List.CopyTo(Array, Index)
  End Sub

End Class
End Namespace
