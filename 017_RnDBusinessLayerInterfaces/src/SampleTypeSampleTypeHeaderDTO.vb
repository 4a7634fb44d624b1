' Carries one link from a sample type and version to a child sample type and version, with
' scheduling settings (delay, frequency, last run state) and texts. Validation comes from the
' attributes on each property. It extends BaseDTO, implements the position-and-sequence interface
' and overrides GetIdentifier to produce a readable key.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports System.ComponentModel.DataAnnotations

Public Class SampleTypeSampleTypeHeaderDTO
    Inherits BaseDTO
    Implements Model.Interfaces.IDTOWithPositionAndSequence

    ''' <summary>
    ''' The four key fields are nullable, so Required can reject a key that was never set instead of
    ''' accepting a default zero.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12)>
    Public Property ST As Decimal?

    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property Version As Decimal?

    <Required>
    <MaxRangeDecimal(12)>
    Public Property ST_Child As Decimal?

    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property ST_Child_Version As Decimal?

    ''' <summary>
    ''' Sequence is bound to IDTOWithSequence, which IDTOWithPositionAndSequence must extend for
    ''' this to compile. Position is the only member bound to the combined interface here, and it is
    ''' non-nullable.
    ''' </summary>
    Public Property Sequence As Decimal? Implements Model.Interfaces.IDTOWithSequence.Sequence

    Public Property Position As Decimal Implements Model.Interfaces.IDTOWithPositionAndSequence.Position

    <MaxRangeDecimal(3)>
    Public Property NumberOfPlannedSamples As Decimal?

    <Required>
    <MaxRangeDecimal(3)>
    Public Property Delay As Decimal

    ''' <summary>The DelayUnit.</summary>
    Public Property DelayUnit As DelayUnit

    ''' <summary> The FrequencyType.</summary>
    Public Property FrequencyType As FrequencyType


    <Required>
    <MaxRangeDecimal(5)>
    Public Property FrequencyValue As Decimal

    ''' <summary>
    ''' FrequencyUnit is free text limited to 20 characters and is not tied to the FrequencyType
    ''' enum by anything in this class.
    ''' </summary>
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

    Public Overrides Function GetIdentifier() As String
        ' Nothing values format as empty text. The child short description slot takes
        ' ShortDescription. For example, ST 5, Version 1, ST_Child 7, ShortDescription "ABC" and
        ' ST_Child_Version 2 give "ST: 5 STVersion: 1 STChild: 7 STChildShortDesc: ABC
        ' STChildVersion: 2.".
        Return String.Format("ST: {0} STVersion: {1} STChild: {2} STChildShortDesc: {3} STChildVersion: {4}.", ST, Version, ST_Child, ShortDescription, ST_Child_Version)
    End Function
End Class
