' Gives a base DTO a settable, enumerable collection of attribute DTOs.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Namespace Model.Interfaces
    Public Interface IHasAttributes
        Inherits IBaseDTO

#Region "Properties"

        Property Attributes() As IEnumerable(Of AttributeDTO)

#End Region

    End Interface
End Namespace
