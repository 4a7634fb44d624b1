' Exposes a settable, nullable sample id on the implementing object.
Namespace Model.Interfaces
    Public Interface IHasSample

#Region "Properties"

        Property SampleId() As Decimal?

#End Region

    End Interface
End Namespace
