' Links a scheduler template and version to an event template, with descriptive texts. Validation
' is declared through attributes.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel.DataAnnotations
Public Class SchedulerTemplateEventTemplateDTO
    Inherits BaseDTO

    <Required>
    <MaxRangeDecimal(12)>
    Public Property SCHT As Decimal?

    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property Version As Decimal?

    <Required>
    <MaxRangeDecimal(12)>
    Public Property ET As Decimal?

    ''' <summary>
    ''' Unlike Version, ET_Version has no Required or range attribute, so it may be left empty.
    ''' </summary>
    Public Property ET_Version As Decimal?

    <MaxLength(80)>
    Public Property Description As String

    <MaxLength(20)>
    Public Property ShortDescription As String

End Class
