''' <summary>
''' Exposes the worksheet type id and version that an implementing object refers to.
''' </summary>
Public Interface IWorksheetTypeInformation
    ReadOnly Property WorksheetType As Decimal
    ReadOnly Property WorksheetTypeVersion As Decimal
End Interface
