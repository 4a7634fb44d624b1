Partial Public Class NewPpsgRowHistorySetter
    Implements IHistorySetter
End Class
