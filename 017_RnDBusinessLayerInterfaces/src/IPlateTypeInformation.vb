''' <summary>
''' Exposes the plate type id and version that an implementing object refers to.
''' </summary>
Public Interface IPlateTypeInformation
    ReadOnly Property PlateType As Decimal
    ReadOnly Property PlateTypeVersion As Decimal
End Interface
