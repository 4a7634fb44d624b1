' Describes one row of a worksheet type: the WT and Version it belongs to, its row number, an
' optional ST with version and short description, and an optional SC with its value. It also holds
' flags for SC_Create and a fixed row position.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    ''' <summary>
    ''' Which attributes are to be shown.
    ''' </summary>
    <HasUpshotModel("Validation.WorksheetType")>
    Public Class WorksheetTypeRowFullDTO
        Inherits BaseDTO

        ''' <summary>
        ''' Required properties are nullable, so an unset value stays Nothing and fails Required
        ''' validation instead of silently defaulting to 0.
        ''' </summary>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property WT() As Decimal?

        ''' <summary>
        ''' Uses the two-argument form of MaxRangeDecimal, as ST_Version does, while the other
        ''' identifiers pass one argument.
        ''' </summary>
        <Required>
        <MaxRangeDecimal(12, 4)>
        Public Property Version() As Decimal?


        <Required>
        <MaxRangeDecimal(4)>
        Public Property RowNr() As Decimal?

        <MaxRangeDecimal(12)>
        Public Property ST() As Decimal?

        <MaxRangeDecimal(12, 4)>
        Public Property ST_Version() As Decimal?

        Public Property ST_ShortDescription As String

        <MaxRangeDecimal(12)>
        Public Property SC() As Decimal?

        Public Property SC_Value As String

        Public Property SC_Create() As NullableBool

        ''' <summary>
        ''' Determines whether the rownr is fixed.
        ''' </summary>
        Public Property Fixed_Position() As NullableBool


    End Class
End Namespace
