' Holds one header-grid filter condition for a task, defaulting to a Contains comparison joined
' with AND, and derives a numeric key object id from Field.
Imports RnD.Common.Interfaces

Namespace Model
''' <summary>
''' Header grid filters DTO
''' </summary>
Public Class TaskFilterDTO
    Inherits BaseDTO

    Public Property TaskId As Nullable(Of Decimal)

    Public Property ColumnID As String
    Public Property ColumnType As String
    Public Property Sequence As Nullable(Of Decimal)
    Public Property [Operator] As String = "Contains"
    Public Property Logic As String = "AND"
    Public Property Value As String
    Public Property Field As String
    Public Property ValueType As String

    Public ReadOnly Property TaskKeyObjectId As Nullable(Of Decimal)
        Get
            If String.IsNullOrEmpty(Field) Then
                Return Nothing
            End If
            ' Only the text before the first '@' is used: "12@Name" gives 12, while "Name@12" or a
            ' Field without a numeric prefix gives Nothing.
            Dim lFieldParts = Field.Split("@"c)
            If Not lFieldParts.FirstOrDefault() Is Nothing Then
                Dim temporaryDecimal As Decimal = Nothing
                If Decimal.TryParse(lFieldParts.First, temporaryDecimal) Then
                    Return temporaryDecimal
                End If
            End If
            Return Nothing
        End Get
    End Property
End Class
End Namespace
