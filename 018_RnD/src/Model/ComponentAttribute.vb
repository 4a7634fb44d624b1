' Wraps an attribute row of a specification component and delegates saving to that owning
' component rather than saving itself.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.Belmebex

Namespace Model
Public Class ComponentAttribute
    Inherits Attribute(Of RndvSpIiCompAu)


    Private mParentComponent As SpecificationComponent

    Public Sub New(ByVal aAttribute As AttributeDTO, ByVal aApi As IAPI, ByVal aParentInstance As ISpecificationComponent)
        MyBase.New(aAttribute, aApi, aParentInstance)
        ' The parent is kept as the concrete SpecificationComponent for CommitChanges; any other
        ' ISpecificationComponent implementation throws InvalidCastException here.
        mParentComponent = DirectCast(aParentInstance, SpecificationComponent)
    End Sub

    Friend Overrides Sub CommitChanges()
        mParentComponent.CommitChanges()
    End Sub

End Class
End Namespace
