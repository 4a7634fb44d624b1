' Comparers that treat allergens, and component tree nodes, as equal when their decimal IDs match.
' Distinct or a dictionary can then remove duplicates by ID, whatever the instance. The node
' comparer reads the ID from each node's Data.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Model.Helpers

    Public Class AllergenIdBasedEqualityComparer
        Implements IEqualityComparer(Of Belmebex.IAllergen)
        Public Overloads Function Equals(ByVal x As Belmebex.IAllergen, ByVal y As Belmebex.IAllergen) As Boolean _
                Implements IEqualityComparer(Of Model.Belmebex.IAllergen).Equals
            ' An item that is Nothing or has no ID matches nothing, not even itself, so Distinct
            ' keeps every such item. Example: allergens with IDs 5, 5 and none reduce to two.
            If x Is Nothing OrElse y Is Nothing Then
                Return False
            End If

            If Not x.ID.HasValue OrElse Not y.ID.HasValue Then Return False

            Return x.ID.Value = y.ID.Value
        End Function

        Public Overloads Function GetHashCode(ByVal obj As Belmebex.IAllergen) As Integer _
                Implements IEqualityComparer(Of Belmebex.IAllergen).GetHashCode
            ' Null and ID-less items all hash to 0; they share a bucket, but Equals never joins
            ' them.
            If obj Is Nothing OrElse Not obj.ID.HasValue Then Return 0
            Return obj.ID.Value.GetHashCode
        End Function
    End Class

    Public Class ComponentTreeNodeIdBasedEqualityComparer
        Implements IEqualityComparer(Of IComponentTreeNode)
        Public Overloads Function Equals(ByVal x As IComponentTreeNode, ByVal y As IComponentTreeNode) As Boolean _
                Implements IEqualityComparer(Of IComponentTreeNode).Equals
            If x Is Nothing OrElse y Is Nothing Then
                Return False
            End If

            ' Nodes whose data has no ID never match, as in the allergen comparer.
            If Not x.Data.Id.HasValue OrElse Not y.Data.Id.HasValue Then Return False

            Return x.Data.Id.Value = y.Data.Id.Value
        End Function

        Public Overloads Function GetHashCode(ByVal obj As IComponentTreeNode) As Integer _
                Implements IEqualityComparer(Of IComponentTreeNode).GetHashCode
            If obj Is Nothing OrElse Not obj.Data.Id.HasValue Then Return 0
            Return obj.Data.Id.Value.GetHashCode
        End Function
    End Class

End Namespace
