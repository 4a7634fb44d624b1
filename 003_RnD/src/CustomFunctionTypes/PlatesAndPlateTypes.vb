' Groups plate ids under each plate type id and version through the nested PlateType list.
Namespace CustomFunctionTypes
Public Class PlatesAndPlateTypes
    Public PlateTypes As List(Of PlateType)

    Public Class PlateType
        Public PlateTypeId As Decimal
        Public PlateTypeVersion As Decimal
        Public PlateIds As List(Of Decimal)
    End Class
End Class
End Namespace
