' Holds the three inputs that info field validators work from: the info field DTO being checked,
' the parent entity that owns its info cards, and the info field business object whose validation
' methods are called. All three are set once in the constructor.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Namespace InfoFieldValidator
    Public MustInherit Class InfoFieldValidatorBase

        Protected ReadOnly Property mInfoFieldBusinessObject As InfoField.InfoField

        Protected ReadOnly Property mParentEntity As IHasInfoCards

        Protected ReadOnly Property mInfoFieldDTO As InfoFieldFullDTO

        Public Sub New(ByVal aInfoFieldDTO As InfoFieldFullDTO, ByVal aParent As IHasInfoCards, ByVal aInfoFieldBusinessObj As InfoField.InfoField)
            mInfoFieldDTO = aInfoFieldDTO
            mParentEntity = aParent
            mInfoFieldBusinessObject = aInfoFieldBusinessObj
        End Sub
    End Class
End Namespace
