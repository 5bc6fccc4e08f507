Imports SAP.Connector

Namespace BExPreCalcRFCServer
''' <summary>
''' Definition of the table "RRX_T_W3QUERY".
''' </summary>
'''<remarks>
''' RowTypeName: <c>RRX_S_W3QUERY</c><br/>
''' RowType: <c>BExPreCalcRFCServer.RRX_S_W3QUERY</c><br/>
''' Cache: <c>True</c><br/>
''' </remarks>
<Serializable()> _
Public Class RRX_T_W3QUERY
    Inherits SAPTable

    ''' <summary>
    ''' For creating a table of the type "RRX_T_W3QUERY".
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Tells the connector that each row of this table is an RRX_S_W3QUERY.
    ''' </summary>
    Public Overrides Function GetElementType() As System.Type
        Return GetType(RRX_S_W3QUERY)
    End Function
    ''' <summary>
    ''' Supplies an empty RRX_S_W3QUERY whenever the connector needs a new row to fill.
    ''' </summary>
    Public Overrides Function CreateNewRow() As Object
        Return New RRX_S_W3QUERY
    End Function

    Public Default Property Item(ByVal Index As Integer) As RRX_S_W3QUERY
        Get
            ' CType throws InvalidCastException if the stored element is not an RRX_S_W3QUERY.
            Return CType(List(Index), RRX_S_W3QUERY)
        End Get
        Set(ByVal Value As RRX_S_W3QUERY)
            List(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As RRX_S_W3QUERY) As Integer
        ' Returns the zero-based position where the row was stored.
        Return List.Add(Value)
    End Function
    ''' <summary>
    ''' Typed wrappers over the inherited List that accept only RRX_S_W3QUERY rows.
    ''' </summary>
    Public Sub Insert(ByVal Index As Integer, ByVal Value As RRX_S_W3QUERY)
        List.Insert(Index, Value)
    End Sub
    Public Function IndexOf(ByVal Value As RRX_S_W3QUERY) As Integer
        Return List.IndexOf(Value)
    End Function
    Public Function Contains(ByVal Value As RRX_S_W3QUERY) As Boolean
        Return List.Contains(Value)
    End Function
    Public Sub Remove(ByVal Value As RRX_S_W3QUERY)
        List.Remove(Value)
    End Sub
    Public Sub CopyTo(ByVal Array() As RRX_S_W3QUERY, ByVal Index As Integer)
        List.CopyTo(Array, Index)
    End Sub
End Class
End Namespace
