' Two lists of nullable equipment type ids, one for methods, one for method cells.
Namespace Model
Public Class EquipmentTypeIdsDTO

    Public Property MethodEquipmentTypesIds() As List(Of Decimal?)
    Public Property MethodCellEquipmentTypesIds() As List(Of Decimal?)

End Class
End Namespace
