' Stand-in for the table base class of the connector (SAP.Connector), the maker's outside code
' that no registry serves. A table travels as XmlSerializer writes it: one element a row, named
' after the row class.
Namespace SAP.Connector
    <Serializable()> _
    Public MustInherit Class SAPTable
        Inherits CollectionBase

        Public MustOverride Function GetElementType() As Type

        Public MustOverride Function CreateNewRow() As Object

        ''' <summary>
        ''' The rows as a DataTable: a column for each field of the row type, a row for each entry.
        ''' </summary>
        Public Function ToADODataTable() As DataTable
            Dim lTable As New DataTable(GetElementType().Name)
            Dim lFields As New List(Of PropertyInfo)
            For Each lProperty As PropertyInfo In GetElementType().GetProperties()
                If lProperty.IsDefined(GetType(RfcFieldAttribute), True) Then
                    lFields.Add(lProperty)
                    lTable.Columns.Add(lProperty.Name, lProperty.PropertyType)
                End If
            Next
            For Each lEntry As Object In List
                Dim lRow As DataRow = lTable.NewRow()
                For Each lField As PropertyInfo In lFields
                    Dim lValue As Object = lField.GetValue(lEntry, Nothing)
                    If lValue IsNot Nothing Then lRow(lField.Name) = lValue
                Next
                lTable.Rows.Add(lRow)
            Next
            Return lTable
        End Function
    End Class
End Namespace
