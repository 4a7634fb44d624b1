Imports RnD.BusinessLayer.Interfaces.Model

Namespace Equipment
    ''' <summary>
    ''' The result is IQueryable, so it can be narrowed further before it is enumerated. Both keys
    ''' accept Nothing.
    ''' </summary>
    Public Interface IEquipmentAttributes
        ''' <summary>
        ''' Get all the attribute1 headers of defined equipment . Attribute1 is a non RnD element.
        ''' </summary>
        ''' <param name="aEquipmentId">Equipment id for which headers are loaded.</param>
        Function GetHeaders(ByVal aEquipmentId As Nullable(Of Decimal), ByVal aEquipmentVersion As Nullable(Of Decimal)) As IQueryable(Of AttributeDTO)
    End Interface
End Namespace
