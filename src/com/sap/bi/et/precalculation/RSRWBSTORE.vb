' Maps the RSRWBSTORE record, which holds WORKBOOKID text, a one-character OBJVERS, a LINENUMBER
' integer, a short CLUSTR and a fixed block of 2886 bytes, and wraps a list of such records in
' RSRWBSTORETable. The structure uses auto-implemented properties, so each one just stores its
' value. The table passes its typed members to the inherited List.
Imports SAP.Connector
Imports SAP.Connector.RfcStructureAttribute
Imports SAP.Connector.RfcFieldAttribute
Imports SAP.Connector.RFCTYPE
Imports System.Xml.Serialization
Imports System.Xml.Schema
Namespace com.sap.bi.et.precalculation

<RfcStructureAttribute(AbapName:="RSRWBSTORE", Length:=2920, Length2:=2944), [Serializable]> _
Public Class RSRWBSTORE
  Inherits SAPStructure

  <RfcFieldAttribute(AbapName:="WORKBOOKID", RfcType:=RFCTYPE_CHAR, Length:=25, Length2:=50, Offset:=0, Offset2:=0), XmlElement(ElementName:="WORKBOOKID", Form:=XmlSchemaForm.Unqualified)> _
  Public Property WORKBOOKID() As String

  <RfcFieldAttribute(AbapName:="OBJVERS", RfcType:=RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=25, Offset2:=50), XmlElement(ElementName:="OBJVERS", Form:=XmlSchemaForm.Unqualified)> _
  Public Property OBJVERS() As String

  ''' <summary>
  ''' OBJVERS ends at 26, so this integer starts at 28, the next multiple of four, leaving two bytes
  ''' unused. In the second layout OBJVERS ends at 52, which is already aligned.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="LINENUMBER", RfcType:=RFCTYPE_INT, Length:=4, Length2:=4, Offset:=28, Offset2:=52), XmlElement(ElementName:="LINENUMBER", Form:=XmlSchemaForm.Unqualified)> _
  Public Property LINENUMBER() As Integer

  <RfcFieldAttribute(AbapName:="CLUSTR", RfcType:=RFCTYPE_INT2, Length:=2, Length2:=2, Offset:=32, Offset2:=56), XmlElement(ElementName:="CLUSTR", Form:=XmlSchemaForm.Unqualified)> _
  Public Property CLUSTR() As Short

  ''' <summary>
  ''' CLUSTD is raw bytes, so its length does not double. It starts at 34 or 58 and ends at 2920 or
  ''' 2944, which are the two structure totals.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="CLUSTD", RfcType:=RFCTYPE_BYTE, Length:=2886, Length2:=2886, Offset:=34, Offset2:=58), XmlElement(ElementName:="CLUSTD", Form:=XmlSchemaForm.Unqualified)> _
  Public Property CLUSTD() As Byte()


End Class


<Serializable()> _
Public Class RSRWBSTORETable
  Inherits SAPTable

  Public Overloads Overrides Function GetElementType() As System.Type
    Return GetType(RSRWBSTORE)
  End Function

  Public Overloads Overrides Function CreateNewRow() As Object
    Return New RSRWBSTORE
  End Function

  Default Public Property Item(ByVal Index As Integer) As RSRWBSTORE
    Get
      Return CType(Me.List(Index), RSRWBSTORE)
    End Get
    Set(ByVal value As RSRWBSTORE)
      Me.List(Index) = value
    End Set
  End Property

  Public Function Add(ByVal Value As RSRWBSTORE) As Integer
    Return Me.List.Add(Value)
  End Function

  Public Sub Insert(ByVal Index As Integer, ByVal Value As RSRWBSTORE)
    Me.List.Insert(Index, Value)
  End Sub

  Public Function IndexOf(ByVal Value As RSRWBSTORE) As Integer
    Return Me.List.IndexOf(Value)
  End Function

  Public Function Contains(ByVal Value As RSRWBSTORE) As Boolean
    Return Me.List.Contains(Value)
  End Function

  Public Sub Remove(ByVal Value As RSRWBSTORE)
    Me.List.Remove(Value)
  End Sub

  Public Overloads Sub CopyTo(ByVal Array() As RSRWBSTORE, ByVal Index As Integer)
    Me.List.CopyTo(Array, Index)
  End Sub

End Class
End Namespace
