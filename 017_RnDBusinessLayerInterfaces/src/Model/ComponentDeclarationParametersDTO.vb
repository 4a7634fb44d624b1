' Holds the input parameters for component declaration requests, all deriving from BaseDTO. The
' bill-of-material variant carries the same spec, level, format and date fields but has no
' cross-contaminant flag. The from-bill-of-material variant inherits every field of the first
' class and adds one explosion item together with its info card.
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Namespace Model
Public Class ComponentDeclarationParametersDTO
    Inherits BaseDTO

    Public Property SpecId As Decimal
    Public Property SpecVersion As Decimal
    Public Property ComponentLevel As ComponentLevel
    Public Property Format As String
    Public Property CalculationDate As DateTimeOffset?
    Public Property CheckForCrossContaminants As Boolean
End Class

Public Class ComponentDeclarationBillOfMaterialParametersDTO
    Inherits BaseDTO

    Public Property SpecId As Decimal
    Public Property SpecVersion As Decimal
    Public Property ComponentLevel As ComponentLevel
    Public Property Format As String
    Public Property CalculationDate As DateTimeOffset?
End Class

Public Class ComponentDeclarationFromBillOfMaterialParametersDTO
    Inherits ComponentDeclarationParametersDTO

    Public Property Item As BillOfMaterialExplosionItemDTO
    Public Property InfoCard As InfoCardFullDTO

End Class

End Namespace
