' Barcode scan reply that adds a list of nullable object ids to the inherited message information.
Imports RnD.Common.Model
Imports RnD.Common.Model.BarcodeScanner

Namespace Model.BarcodeScanner
Public Class BarcodeScanResponse
    Inherits MessageInformation
    Implements IBarcodeScanResponse

    Public Property ObjectIds As List(Of Decimal?) Implements IBarcodeScanResponse.ObjectIds
End Class
End Namespace
