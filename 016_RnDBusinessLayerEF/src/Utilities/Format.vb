Imports System.ComponentModel

Namespace Utilities

''' <summary>
''' Each member's Description holds its short format code; the codes are case-sensitive, so "R" and
''' "r", and "F" and "f", are different formats.
''' </summary>
Public Enum Format
    <Description("F")> Float
    <Description("I")> [Integer]
    <Description("R")> Round
    <Description("r")> Significance
    <Description("E")> Exponential
    <Description("f")> AsIs
    <Description("D")> [Date]
    <Description("C")> FixedLengthText
    <Description("NLC")> NonLocalizableFixedLengthText
    <Description("L")> Lookup
    <Description("N")> Numeric
    <Description("V")> Variable
    <Description("M")> Mask
    ''' <summary>Date and time format (formulation attributes); its code is a guess: no caller shows it.</summary>
    <Description("DT")> DateTime
    <Description("")> Undefined
End Enum
End Namespace
