' Links a workflow template and version to an info profile and version. Beyond the keys, it
' carries sequence, protection and visibility states, frequency and last run data, display texts
' and a step status. GetIdentifier produces a readable key.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel.DataAnnotations

<HasUpshotModel("Validation.InfoProfile")>
Public Class WorkflowTemplateInfoProfileHeaderDTO
    Inherits BaseDTO
    Implements Model.Interfaces.IDTOWithSequence

    <Required>
    <MaxRangeDecimal(12)>
    Public Property WF_TP As Decimal?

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

    ''' <summary>
    ''' IsProtected and IsHidden are ThreeState rather than Boolean, which allows a third state
    ''' beyond true and false.
    ''' </summary>
    Public Property IsProtected As ThreeState

    Public Property IsHidden As ThreeState

    ''' <summary> The FrequencyType.</summary>
    Public Property FrequencyType As FrequencyType

    <Required>
    <MaxRangeDecimal(5)>
    Public Property FrequencyValue As Decimal

    <MaxLength(20)>
    Public Property FrequencyUnit As String
    ''' <summary> Invert Frequency </summary>
    Public Property InvertFrequency As NullableBool
    Public Property LastScheduled As Nullable(Of DateTimeOffset)

    <Required>
    <MaxRangeDecimal(5)>
    Public Property LastCount As Decimal

    <MaxLength(40)>
    Public Property LastValue As String

    ''' <summary>The state of Attribute inheritance.</summary>
    Public Property InheritAttributes As ThreeState

    <MaxLength(80)>
    Public Property Description As String

    <MaxLength(20)>
    Public Property ShortDescription As String

    Public Property UseCurrentVersion As Boolean

    Public Property ImageLink As String

    <MaxLength(80)>
    Public Property DisplayTitle As String

    ''' <summary>
    ''' StepStatus has no validation attribute and may be Nothing.
    ''' </summary>
    Public Property StepStatus As Decimal?

    Public Overrides Function GetIdentifier() As String
        ' The "IP" slot shows ShortDescription, not the IP number. Nothing values format as empty
        ' text. For example, WF_TP 3, Version 1, Sequence 2 and ShortDescription "XY" give "WF: 3
        ' Version: 1 Sequence: 2 IP: XY.".
        Return String.Format("WF: {0} Version: {1} Sequence: {2} IP: {3}.", WF_TP, Version, Sequence, ShortDescription)
    End Function
End Class
