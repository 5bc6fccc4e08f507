' Holds a list of BICS_PROV_MESSAGE rows as a typed table on top of the connector's SAPTable base.
' The two overrides give the row type and produce a blank row. Every other member passes straight
' to the inherited List, casting its argument or result to BICS_PROV_MESSAGE.
Imports SAP.Connector
Imports SAP.Connector.RfcStructureAttribute
Imports SAP.Connector.RfcFieldAttribute
Imports SAP.Connector.RFCTYPE
Imports System.Xml.Serialization
Imports System.Xml.Schema

Namespace com.sap.bi.et.precalculation
<Serializable()> _
Public Class BICS_PROV_T_MESSAGE
    Inherits SAPTable

    Public Overloads Overrides Function GetElementType() As System.Type
        Return GetType(BICS_PROV_MESSAGE)
    End Function

    Public Overloads Overrides Function CreateNewRow() As Object
        Return New BICS_PROV_MESSAGE
    End Function

    Default Public Property Item(ByVal Index As Integer) As BICS_PROV_MESSAGE
        Get
            ' If the list holds an object of another type, CType throws instead of returning
            ' Nothing; a Nothing entry comes back as Nothing.
            Return CType(Me.List(Index), BICS_PROV_MESSAGE)
        End Get
        Set(ByVal value As BICS_PROV_MESSAGE)
            Me.List(Index) = value
        End Set
    End Property

    Public Function Add(ByVal Value As BICS_PROV_MESSAGE) As Integer
        Return Me.List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As BICS_PROV_MESSAGE)
        Me.List.Insert(Index, Value)
    End Sub

    Public Function IndexOf(ByVal Value As BICS_PROV_MESSAGE) As Integer
        Return Me.List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As BICS_PROV_MESSAGE) As Boolean
        Return Me.List.Contains(Value)
    End Function

    Public Sub Remove(ByVal Value As BICS_PROV_MESSAGE)
        Me.List.Remove(Value)
    End Sub

    Public Overloads Sub CopyTo(ByVal Array() As BICS_PROV_MESSAGE, ByVal Index As Integer)
        Me.List.CopyTo(Array, Index)
    End Sub

End Class
End Namespace
