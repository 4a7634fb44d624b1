' Gives a base DTO a settable collection of full info card DTOs.
Imports RnD.Common.Interfaces

Namespace Model.Interfaces
    Public Interface IHasInfoCards
        Inherits IBaseDTO

#Region "Properties"

        Property InfoCards() As IEnumerable(Of InfoCardFullDTO)

#End Region

    End Interface
End Namespace
