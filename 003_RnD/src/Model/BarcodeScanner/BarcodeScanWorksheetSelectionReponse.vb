' Details reply that adds a selected worksheet row; the constructor sets Refresh to False
' explicitly.
Namespace Model.BarcodeScanner
Public Class BarcodeScanWorksheetSelectionReponse
    Inherits BarcodeScanInDetailsReponse

    Public Sub New()
        MyBase.New()
        Refresh = False
    End Sub

    Public Property Selection As IWorksheetDetailsRow
End Class
End Namespace
