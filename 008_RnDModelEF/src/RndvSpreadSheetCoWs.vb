Partial Public Class RndvSpreadSheetCoWs
End Class
