' Exposes a settable, nullable request id on the implementing object.
Namespace Model.Interfaces
    Public Interface IHasRequest

#Region "Properties"

        Property RequestId() As Decimal?

#End Region

    End Interface
End Namespace
