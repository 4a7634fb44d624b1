Namespace Model
''' <summary>
''' Class representing barcode scan worksheet selection result.
''' </summary>
Public Class BarcodeScanWorksheetSelectionReponseDTO
    Inherits BarcodeScanInDetailsTabResponseDTO

    ''' <summary>
    ''' The worksheet row picked by the scan. It stays Nothing until set.
    ''' </summary>
    Public Property Selection As WorksheetDetailsRowDTO

End Class

End Namespace
