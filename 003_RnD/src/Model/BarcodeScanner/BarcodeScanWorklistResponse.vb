' Message information reply that also carries a list of IMethod objects.
Namespace Model.BarcodeScanner
Public Class BarcodeScanWorklistResponse
    Inherits Common.Model.MessageInformation

    Public Property Methods As List(Of IMethod)
End Class
End Namespace
