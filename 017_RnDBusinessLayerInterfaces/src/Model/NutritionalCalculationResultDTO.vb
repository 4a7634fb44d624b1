' Result of a nutritional calculation: the context, the explosion root header, validity and
' partial roll-up flags, the parameter list, and a PPSGLevel.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Model
Public Class NutritionalCalculationResultDTO
    Inherits BaseDTO

    Public Property NutritionalContext As NutritionalContextDTO

    Public Property ExplosionRoot As RegulatorySpecificationHeaderDTO

    Public Property ExplosionIsValid As Boolean

    Public Property IsPartialRollUp As Boolean

    Public Property NutritionalParameters As List(Of NutritionalParameterDTO)


    Public Property PPSGLevel As PPSGLevel

End Class
End Namespace
