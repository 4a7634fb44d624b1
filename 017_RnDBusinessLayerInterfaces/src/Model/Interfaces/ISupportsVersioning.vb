' Ties a base DTO to a versioned object: a read-only object type plus a nullable object id and
' version.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model.Interfaces
    Public Interface ISupportsVersioning
        Inherits IBaseDTO

#Region "Properties"

        ReadOnly Property ObjectType() As ObjectType

        Property ObjectId() As Decimal?

        Property ObjectVersion() As Decimal?

#End Region

    End Interface
End Namespace
