' Barcode scan reply that adds a Refresh flag, exposed through IBarcodeScanInDetailsReponse, to
' the inherited message information.
Imports RnD.Common.Model
Imports RnD.Common.Model.BarcodeScanner

Namespace Model.BarcodeScanner
Public Class BarcodeScanInDetailsReponse
    Inherits MessageInformation
    Implements IBarcodeScanInDetailsReponse

    Public Property Refresh As Boolean Implements IBarcodeScanInDetailsReponse.Refresh
End Class
End Namespace
