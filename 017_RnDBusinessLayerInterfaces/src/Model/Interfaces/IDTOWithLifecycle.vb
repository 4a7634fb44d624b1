' Adds a nullable lifecycle version and a nullable status value to a base DTO.
Imports RnD.Common.Interfaces

Namespace Model.Interfaces
    Public Interface IDTOWithLifecycle
        Inherits IBaseDTO

#Region "Properties"

        Property LifecycleVersion() As Decimal?

        Property Status() As Decimal?

#End Region

    End Interface
End Namespace
