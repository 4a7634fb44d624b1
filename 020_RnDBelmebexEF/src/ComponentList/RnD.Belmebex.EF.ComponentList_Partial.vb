' Equality comparers for AllergenDTO and ComponentTreeNode that compare items by their ID alone,
' for use with LINQ set operations or hashed collections. An item that is Nothing, or that has no
' ID, never equals anything, not even itself, and hashes to 0.
Namespace ComponentList

    Public Class AllergenIdBasedEqualityComparer
        Implements IEqualityComparer(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO)

        Public Function Equals(x As BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO, y As BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO) As Boolean Implements IEqualityComparer(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO).Equals
            ' Two DTOs that both lack an ID are treated as different, so Distinct keeps both of
            ' them.
            If x Is Nothing OrElse y Is Nothing Then Return False
            If Not x.ID.HasValue OrElse Not y.ID.HasValue Then Return False
            ' For example, two DTOs with ID 5 but different descriptions count as equal.
            Return x.ID.Value = y.ID.Value

        End Function

        Public Function GetHashCode(obj As BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO) As Integer Implements IEqualityComparer(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO).GetHashCode
            ' Items without an ID all share hash 0, which is consistent with Equals because it
            ' still keeps them apart.
            If obj Is Nothing OrElse Not obj.ID.HasValue() Then Return 0
            Return obj.ID.Value.GetHashCode

        End Function

    End Class

    Public Class ComponentTreeNodeIdBasedEqualityComparer
        Implements IEqualityComparer(Of ComponentTreeNode)

        Public Function Equals(x As ComponentTreeNode, y As ComponentTreeNode) As Boolean Implements IEqualityComparer(Of ComponentTreeNode).Equals
            If x Is Nothing OrElse y Is Nothing Then Return False
            If Not x.Data.ID.HasValue OrElse Not y.Data.ID.HasValue Then Return False
            ' Nodes are compared by the ID of their Data, so two separate node objects that wrap
            ' the same ID are equal.
            Return x.Data.ID.Value = y.Data.ID.Value

        End Function
        Public Function GetHashCode(obj As ComponentTreeNode) As Integer Implements IEqualityComparer(Of ComponentTreeNode).GetHashCode
            If obj Is Nothing OrElse Not obj.Data.ID.HasValue() Then Return 0
            Return obj.Data.ID.Value.GetHashCode

        End Function

    End Class

End Namespace
