' Defines when two property metadata DTOs count as the same entry by comparing five string fields,
' with Nothing treated as empty, and supplies a matching hash so the comparer can drive hash-based
' collections such as HashSet or LINQ Distinct.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Layout
    Public Class PropertyMetadataDTOEqualityComparer
        Implements IEqualityComparer(Of PropertyMetadataDTO)

        Public Overloads Function Equals(x As PropertyMetadataDTO, y As PropertyMetadataDTO) As Boolean Implements IEqualityComparer(Of PropertyMetadataDTO).Equals
            ' Each field is normalised from Nothing to an empty string, so a DTO with ColumnId
            ' Nothing equals one with ColumnId "" when the other four fields agree.
            Dim lXName As String = If(x.Name Is Nothing, String.Empty, x.Name)
            Dim lYName As String = If(y.Name Is Nothing, String.Empty, y.Name)
            Dim lXColumnId As String = If(x.ColumnId Is Nothing, String.Empty, x.ColumnId)
            Dim lYColumnId As String = If(y.ColumnId Is Nothing, String.Empty, y.ColumnId)
            Dim lXColumnIdSelector As String = If(x.ColumnIdSelector Is Nothing, String.Empty, x.ColumnIdSelector)
            Dim lYColumnIdSelector As String = If(y.ColumnIdSelector Is Nothing, String.Empty, y.ColumnIdSelector)
            Dim lXColumnType As String = If(x.ColumnType Is Nothing, String.Empty, x.ColumnType)
            Dim lYColumnType As String = If(y.ColumnType Is Nothing, String.Empty, y.ColumnType)
            Dim lXColumnTypeSelector As String = If(x.ColumnTypeSelector Is Nothing, String.Empty, x.ColumnTypeSelector)
            Dim lYColumnTypeSelector As String = If(y.ColumnTypeSelector Is Nothing, String.Empty, y.ColumnTypeSelector)

            ' String.Equals here is ordinal and case-sensitive, so "Name" and "name" differ;
            ' AndAlso stops at the first field that does not match.
            Return lXName.Equals(lYName) AndAlso lXColumnId.Equals(lYColumnId) AndAlso lXColumnIdSelector.Equals(lYColumnIdSelector) AndAlso lXColumnType.Equals(lYColumnType) AndAlso lXColumnTypeSelector.Equals(lYColumnTypeSelector)
        End Function

        Public Overloads Function GetHashCode(obj As PropertyMetadataDTO) As Integer Implements IEqualityComparer(Of PropertyMetadataDTO).GetHashCode
            ' Uses the same Nothing-to-empty mapping as Equals, which keeps DTOs that compare
            ' equal producing equal hashes.
            Dim lNameHash As Integer = If(obj.Name Is Nothing, String.Empty, obj.Name).GetHashCode
            Dim lColumnIdHash As Integer = If(obj.ColumnId Is Nothing, String.Empty, obj.ColumnId).GetHashCode
            Dim lColumnIdSelectorHash As Integer = If(obj.ColumnIdSelector Is Nothing, String.Empty, obj.ColumnIdSelector).GetHashCode
            Dim lColumnTypeHash As Integer = If(obj.ColumnType Is Nothing, String.Empty, obj.ColumnType).GetHashCode
            Dim lColumnTypeSelectorHash As Integer = If(obj.ColumnTypeSelector Is Nothing, String.Empty, obj.ColumnTypeSelector).GetHashCode

            ' XOR ignores which field a value came from, so two DTOs whose field values are
            ' swapped share a hash and only Equals tells them apart.
            Return lNameHash Xor lColumnIdHash Xor lColumnIdSelectorHash Xor lColumnTypeHash Xor lColumnTypeSelectorHash
        End Function
    End Class
End Namespace
