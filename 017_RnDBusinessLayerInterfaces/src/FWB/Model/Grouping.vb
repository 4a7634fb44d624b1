' A named grouping at a level, listing grouped item strings and its parent.
Namespace FWB.Model
    Public Class Grouping
        Public Property Level As Integer
        Public Property GroupingId As String
        Public Property GroupedItems As List(Of String)
        Public Property GroupingParent As String
    End Class
End Namespace
