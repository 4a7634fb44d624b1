' Gives a base DTO a single, settable assigned document header.
Imports RnD.Common.Interfaces

Namespace Model.Interfaces
    Public Interface IHasDocument
        Inherits IBaseDTO

#Region "Properties"

        Property AssignedDocument() As DocumentHeaderDTO

#End Region

    End Interface
End Namespace
