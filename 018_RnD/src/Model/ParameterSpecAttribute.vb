' Wraps an attribute of a parameter specification. The constructor casts the parent to the
' concrete ParameterSpecification, and committing the attribute commits that whole parent.
Imports RnD.Model
Imports RnD.API
Imports RnD.Model.EF
Imports RnD.Model.BaseTypes
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model

Public Class ParameterSpecAttribute
    Inherits Attribute(Of RndvIpIePsAu)

    Private ReadOnly mParentParameterSpec As ParameterSpecification

    Public Sub New(aAttribute As AttributeDTO, ByVal aApi As IAPI, ByVal aParentInstance As IParameterSpecification)
        MyBase.New(aAttribute, aApi, aParentInstance)
        mParentParameterSpec = DirectCast(aParentInstance, ParameterSpecification)
    End Sub

    Friend Overrides Sub CommitChanges()
        mParentParameterSpec.CommitChanges()
    End Sub

End Class

End Namespace
