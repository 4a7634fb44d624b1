' Plain tree node for a material, holding a specification id and version, four calculated
' quantities and a list of child nodes of the same type. Unlike the formulation header, its
' quantity properties are simple auto properties, so setting one never triggers recalculation.
Namespace FWB.Model
    ''' <summary>
    ''' Used to access spec quantities members and holds a list of child materials.
    ''' </summary>
    Public Class MaterialWithChildsDTO
        Implements IHasCalculatedQuantities,
                   IHasSpecificationAndChildMaterials(Of MaterialWithChildsDTO)

        Public Property Specification As Decimal Implements IHasSpecificationIdAndVersion.Specification
        Public Property SpecificationVersion As Decimal Implements IHasSpecificationIdAndVersion.SpecificationVersion
        Public Property MaterialUniqueID As Decimal
        Public Property Quantity As Double Implements IHasCalculatedQuantities.Quantity
        Public Property RelativeQuantity As Double Implements IHasCalculatedQuantities.RelativeQuantity
        Public Property RolledupQuantity As Double Implements IHasCalculatedQuantities.RolledupQuantity
        ''' <summary>
        ''' Stays Nothing until assigned, so code walking the tree must handle a missing list.
        ''' </summary>
        Public Property Children As List(Of MaterialWithChildsDTO) Implements IHasSpecificationAndChildMaterials(Of MaterialWithChildsDTO).Children
        Public Property RescaledQuantity As Double Implements IHasCalculatedQuantities.RescaledQuantity
    End Class
End Namespace
