' Carries four Decimal header fields, each limited by MaxRangeDecimal: Request and Location take
' 12, while Alternative and BomUsage take 2.
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Interfaces

Namespace FWB.Model
    Public Class FormulationBomHeaderDTO
        Inherits BaseDTO

        <MaxRangeDecimal(12)>
        Public Property Request As Decimal
        <MaxRangeDecimal(12)>
        Public Property Location As Decimal
        <MaxRangeDecimal(2)>
        Public Property Alternative As Decimal
        <MaxRangeDecimal(2)>
        Public Property BomUsage As Decimal
    End Class
End Namespace
