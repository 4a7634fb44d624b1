' Exposes a settable AllowModify value on the implementing object.
Imports RnD.Common.Enums

Namespace Model.Interfaces
    Public Interface IHasAllowModify
        Property AllowModify() As AllowModify

    End Interface
End Namespace
