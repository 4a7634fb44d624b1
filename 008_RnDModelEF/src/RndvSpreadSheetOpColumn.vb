Partial Public Class RndvSpreadSheetOpColumn
End Class
