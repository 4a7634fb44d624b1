' Groups worksheet ids under each worksheet type id and version. Neither list is created here, so
' callers must assign them before use.
Namespace CustomFunctionTypes
Public Class WorksheetsAndWorksheetTypes
    Public WorksheetTypes As List(Of WorksheetType)

    Public Class WorksheetType
        Public WorksheetTypeId As Decimal
        Public WorksheetTypeVersion As Decimal
        Public WorksheetIds As List(Of Decimal)
    End Class
End Class
End Namespace
