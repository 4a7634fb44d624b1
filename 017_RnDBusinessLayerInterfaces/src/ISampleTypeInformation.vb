''' <summary>
''' Exposes the sample type id, version, context and sequence; each is a nullable Decimal, so
''' callers have to handle Nothing.
''' </summary>
Public Interface ISampleTypeInformation
    ReadOnly Property SampleType As Decimal?
    ReadOnly Property SampleTypeVersion As Decimal?
    ReadOnly Property Context As Decimal?
    ReadOnly Property Sequence As Decimal?
End Interface
