' One builder sheet, with formulation columns in Formulations and material rows in Materials, plus
' descriptions and a CreatedOn that may be Nothing.
Imports RnD.Common.Interfaces


Namespace FWB.Model
    Public Class FormulationBuilderDTO
        Inherits BaseDTO

        Public Property Id As Decimal
        Public Property Formulations As List(Of FormulationBuilderColumnDTO)
        Public Property Materials As List(Of FormulationBuilderRowDTO)
        Public Property Description As String
        Public Property ShortDescription As String
        Public Property CreatedOn As DateTimeOffset?
    End Class

End Namespace
