' Wraps an attribute of a specification BOM item and hands commits to the owning item instead of
' saving the attribute on its own.
Option Strict On
Option Explicit On

Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Model.Belmebex
Imports RnD.Model.EF
Imports RnD.Utilities

Namespace Model
<RequiredLoggerProperty>
Public Class BomItemAttribute
    Inherits Attribute(Of RndvBomItemAu)

    Private mBomItem As SpecificationBomItem

    Public Sub New(aAttribute As AttributeDTO, aApi As IAPI, aParentInstance As ISpecificationBomItem)
        MyBase.New(aAttribute, aApi, aParentInstance)
        ' The cast throws if the parent is not a SpecificationBomItem, so only that concrete type
        ' can own this attribute.
        mBomItem = CType(aParentInstance, SpecificationBomItem)
    End Sub

    Friend Overrides Sub CommitChanges()
        mBomItem.CommitChanges()
    End Sub

End Class
End Namespace
