' Identifies a layout by request, layout number, layout version and layout type, with the fields
' from BaseDTO.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Namespace FWB.Model
    Public Class FormulationLayoutHeaderDTO
        Inherits BaseDTO

        Public Property Request As Decimal
        Public Property Layout As Decimal
        Public Property LayoutVersion As Decimal
        Public Property LayoutType As LayoutType

    End Class
End Namespace
