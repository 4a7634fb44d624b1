' Carries a list of specification id and version pairs, with both members nullable, alongside a
' list of Decimal item ids.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Namespace FWB.Model
    Public Class SpecItemsValueDTO
        Inherits Global.RnD.Common.Interfaces.BaseDTO
        Public Property MaterialList As List(Of SpecValues)
        <Global.RnD.Common.Attributes.IgnoreValidation>
        Public Property ItemList As List(Of Decimal)
    End Class

    Public Class SpecValues
        Public Property Specification As Decimal?
        Public Property SpecificationVersion As Decimal?
    End Class
End Namespace
