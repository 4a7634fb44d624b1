' Describes a protocol cell's sample type at two levels: the header class holds keys, planned and
' maximum sample counts, a lifecycle reference and a code mask, and the full class inherits all of
' it and adds attributes.
Namespace Model
    Public Class ProtocolCellSampleTypeHeaderDTO
        Inherits RnD.Common.Interfaces.BaseDTO
        Public Property Protocol As Decimal?
        Public Property Version As Decimal?
        Public Property SampleType As Decimal?
        Public Property SampleTypeVersion As Decimal?
        Public Property ProtocolRow As Decimal?
        Public Property ProtocolColumn As Decimal?
        Public Property Sequence As Decimal?
        Public Property NumberOfPlannedSamples As Decimal?
        Public Property SampleLifeCycle As Decimal?
        Public Property SampleLifeCycleVersion As Decimal?
        Public Property SampleCodeMask As String
        ''' <summary>
        ''' These flags use ThreeState rather than Boolean; as enum values they never hold Nothing
        ''' and default to the member valued 0.
        ''' </summary>
        Public Property AddStPp As RnD.Common.Enums.ThreeState
        Public Property AddStIp As RnD.Common.Enums.ThreeState
        Public Property MaximumNumberOfSamples As Decimal?
        Public Property InheritAttribute As RnD.Common.Enums.ThreeState

    End Class
    Public Class ProtocolCellSampleTypeFullDTO
        Inherits ProtocolCellSampleTypeHeaderDTO

        ''' <summary>
        ''' Has no initializer, so Attributes is Nothing until set; check it before enumerating.
        ''' </summary>
        Public Property Attributes As IEnumerable(Of AttributeDTO)

    End Class
End Namespace
