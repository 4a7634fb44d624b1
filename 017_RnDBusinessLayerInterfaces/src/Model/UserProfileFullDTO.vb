' Extends the user profile header with its attributes, users, tasks and functional access rights,
' and can turn those sequences into materialised lists through IEnumeratorEvaluator.
Imports RnD.Common.Interfaces

Namespace Model
    Public Class UserProfileFullDTO : Inherits UserProfileHeaderDTO : Implements IEnumeratorEvaluator
        Public Property Attributes As IEnumerable(Of AttributeDTO)
        Public Property Users As IEnumerable(Of UserFullDTO)
        Public Property Tasks As IEnumerable(Of Model.TaskDefinitionHeaderDTO)
        Public Property Fars As IEnumerable(Of FunctionalAccessRightDTO)

#Region "IEnumeratorEvaluator"

        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            ' ToList runs any deferred query once and stores the result, so later reads do not
            ' re-run it; a collection left as Nothing stays Nothing.
            If Attributes IsNot Nothing Then Me.Attributes = Me.Attributes.ToList()
            If Users IsNot Nothing Then Me.Users = Me.Users.ToList()
            If Tasks IsNot Nothing Then Me.Tasks = Me.Tasks.ToList()
            If Fars IsNot Nothing Then Me.Fars = Me.Fars.ToList()
        End Sub

#End Region
    End Class
End Namespace
