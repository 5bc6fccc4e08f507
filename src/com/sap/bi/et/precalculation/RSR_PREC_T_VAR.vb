' Provides a typed list of RRX_VAR records on top of SAPTable. The overrides give RRX_VAR as the
' row type and create a blank RRX_VAR. The remaining members pass straight to the inherited List,
' casting reads to RRX_VAR.
Imports SAP.Connector
Imports SAP.Connector.RfcStructureAttribute
Imports SAP.Connector.RfcFieldAttribute
Imports SAP.Connector.RFCTYPE
Imports System.Xml.Serialization
Imports System.Xml.Schema


Namespace com.sap.bi.et.precalculation
''' <summary>
''' table to store variants
''' </summary>
<Serializable()> _
Public Class RSR_PREC_T_VAR
  Inherits SAPTable

  Public Overloads Overrides Function GetElementType() As System.Type
    Return GetType(RRX_VAR)
  End Function

  Public Overloads Overrides Function CreateNewRow() As Object
    Return New RRX_VAR
  End Function

  Default Public Property Item(ByVal Index As Integer) As RRX_VAR
    Get
      ' CType throws for an entry of another type.
      Return CType(Me.List(Index), RRX_VAR)
    End Get
    Set(ByVal value As RRX_VAR)
      Me.List(Index) = value
    End Set
  End Property

  ''' <summary>
  ''' Add returns the position of the new entry, as the inherited List reports it.
  ''' </summary>
  Public Function Add(ByVal Value As RRX_VAR) As Integer
    Return Me.List.Add(Value)
  End Function

  Public Sub Insert(ByVal Index As Integer, ByVal Value As RRX_VAR)
    Me.List.Insert(Index, Value)
  End Sub

  Public Function IndexOf(ByVal Value As RRX_VAR) As Integer
    Return Me.List.IndexOf(Value)
  End Function

  Public Function Contains(ByVal Value As RRX_VAR) As Boolean
    Return Me.List.Contains(Value)
  End Function

  Public Sub Remove(ByVal Value As RRX_VAR)
    Me.List.Remove(Value)
  End Sub

  Public Overloads Sub CopyTo(ByVal Array() As RRX_VAR, ByVal Index As Integer)
    Me.List.CopyTo(Array, Index)
  End Sub

End Class
End Namespace
