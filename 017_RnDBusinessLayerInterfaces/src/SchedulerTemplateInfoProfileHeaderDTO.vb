' Links a scheduler template and version to an info profile and version, ordered by Sequence. Key
' fields are required nullable decimals with range attributes.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Attributes
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' WorkflowTemplateInfoProfileHeaderDTO carries this same model name.
''' </summary>
<HasUpshotModel("Validation.InfoProfile")>
Public Class SchedulerTemplateInfoProfileHeaderDTO
    Inherits BaseDTO
    Implements Model.Interfaces.IDTOWithSequence

    <Required>
    <MaxRangeDecimal(12)>
    Public Property SCHT As Decimal?

    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property Version As Decimal?

    <Required>
    <MaxRangeDecimal(12)>
    Public Property IP As Decimal?

    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property IP_Version As Decimal?

    Public Property Sequence As Decimal? Implements Model.Interfaces.IDTOWithSequence.Sequence
End Class
