Partial Public Class RndvSpreadSheetOp
End Class
