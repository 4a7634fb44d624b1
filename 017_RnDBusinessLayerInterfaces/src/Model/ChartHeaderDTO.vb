' Flat data carrier for a chart definition: identity, context keys, texts, axis settings, Sqc
' values, custom function names and lifecycle state. String lengths are limited with
' DataAnnotations MaxLength and decimals with MaxRangeDecimal, so validation that reads those
' attributes can reject oversize values. Some properties are bound to IHasId, IDTOWithExecDates
' and IDTOWithLifecycle, so shared code can read ids, dates and status without knowing this type.
' Apart from auto-properties, only HasComments, GetIdentifier and ToString compute anything.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model
    
    Public Class ChartHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle, IHasId, IDTOWithExecDates

        ''' <summary>
        ''' Nullable, so a chart can be held here without an ID; exposed through IHasId.
        ''' </summary>
        Property ID As Nullable(Of Decimal) Implements IHasId.ID
        <MaxLength(20)>
        Public Property ShortDescription As String
        <MaxRangeDecimal(12, 0)>
        Property ChartTypeId As Nullable(Of Decimal)
        <MaxRangeDecimal(12, 4)>
        Property ChartTypeVersion As Nullable(Of Decimal)
        ''' <summary>
        ''' This is a plain Decimal, so an unset Context reads as 0, not Nothing, unlike the
        ''' nullable ids.
        ''' </summary>
        Public Property Context As Decimal
        Public Property ContextKey1 As String
        Public Property ContextKey2 As String
        Public Property ContextKey3 As String
        Public Property ContextKey4 As String
        Public Property ContextKey5 As String
        Property ObjectType As ObjectType
        <MaxLength(20)>
        Property ObjectShortDescription As String
        <MaxLength(80)>
        Public Property Description As String
        <MaxLength(255)>
        Public Property ChartTitle As String
        <MaxLength(255)>
        Public Property XAxisTitle As String
        <MaxLength(255)>
        Public Property YAxisTitle As String
        <MaxLength(80)>
        Public Property YAxisUnit As String
        Public Property SortByX As NullableBool
        Public Property CreationDate As Nullable(Of DateTimeOffset)
        <MaxRangeDecimal(4, 0)>
        Public Property DatapointCount As Nullable(Of Decimal)
        <MaxLength(20)>
        Public Property DatapointUnit As String
        <MaxRangeDecimal(3, 0)>
        Public Property XrMeasurements As Nullable(Of Decimal)
        <MaxRangeDecimal(2, 0)>
        Public Property XrMaxCharts As Nullable(Of Decimal)
        Public Property SqcAverage As Nullable(Of Double)
        Public Property SqcStandardDeviation As Nullable(Of Double)
        Public Property SqcAverageRange As Nullable(Of Double)
        Public Property SqcStandardDeviationRange As Nullable(Of Double)
        ''' <summary>
        ''' The two execution dates are the only members bound to IDTOWithExecDates, and either may
        ''' be Nothing.
        ''' </summary>
        Property ExecutionStartDate As Nullable(Of DateTimeOffset) Implements IDTOWithExecDates.ExecutionStartDate
        Property ExecutionEndDate As Nullable(Of DateTimeOffset) Implements IDTOWithExecDates.ExecutionEndDate
        <MaxLength(255)>
        Public Property AssignmentCustomFunction As String
        <MaxLength(255)>
        Public Property ValidationCustomFunction As String
        <MaxLength(255)>
        Public Property VisualizationCustomFunction As String
        <MaxLength(255)>
        Public Property ValidSqcRule1 As String
        <MaxLength(255)>
        Public Property ValidSqcRule2 As String
        <MaxLength(255)>
        Public Property ValidSqcRule3 As String
        <MaxLength(255)>
        Public Property ValidSqcRule4 As String
        <MaxLength(255)>
        Public Property ValidSqcRule5 As String
        <MaxLength(255)>
        Public Property ValidSqcRule6 As String
        <MaxLength(255)>
        Public Property ValidSqcRule7 As String
        <MaxRangeDecimal(2, 0)>
        Public Property XrSerieSequence As Decimal
        <MaxLength(255)>
        Public Property LastComment As String
        <MaxLength(2)>
        Public Property ChartClass As String
        <Global.RnD.Common.Attributes.PreventCustomExport>
        Public Property LogHistory As NullableBool
        Public Property Comment As String
        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion
#Region "Lifecycles"
        ''' <summary>
        ''' Description: The lifecycle state.
        ''' </summary>
        <MaxLength(40)>
        Public Property LifeCycleDescription As String
        ''' <summary>
        ''' Comment on the last modification.
        ''' </summary>
        <MaxLength(255)>
        Public Property ModifyReason As String
        ''' <summary>
        ''' Determines if a modification comment is available
        ''' </summary>
        ReadOnly Property HasComments As Boolean
            Get
                ' Whitespace counts as a comment: a ModifyReason of " " gives True, while Nothing
                ' or "" gives False.
                Return (Not String.IsNullOrEmpty(ModifyReason))
            End Get
        End Property
#End Region
        <MaxLength(255)>
        Public Property StatusStyle1 As String
        Public Property SqcMin As Nullable(Of Double)
        Public Property SqcMax As Nullable(Of Double)

        Public Overrides Function GetIdentifier() As String
            ' Adds a "CH: " prefix and a trailing space. For example, ShortDescription "P1" gives
            ' "CH: P1 ", and Nothing gives "CH:  ".
            Return String.Format("CH: {0} ", Me.ShortDescription)
        End Function

        Public Overrides Function ToString() As String
            ' Returns the short description alone. String.Format turns Nothing into an empty
            ' string, so the result is never Nothing.
            Return String.Format("{0}", Me.ShortDescription)
        End Function

#Region "IDTOWithLifecycle"

        ''' <summary>
        ''' Only Status and LifecycleVersion are bound to IDTOWithLifecycle. LifeCycle,
        ''' StatusDescription and Active are ordinary properties despite this region.
        ''' </summary>
        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As Nullable(Of Decimal)
        Public Property StatusDescription As String
        Public Property Status As Nullable(Of Decimal) Implements IDTOWithLifecycle.Status
        Public Property Active As NullableBool

#End Region

        ''' <summary>
        ''' Overloads hides a same-named base property of matching signature instead of overriding
        ''' it, so code holding the object through a base-typed reference does not reach this
        ''' auto-property.
        ''' </summary>
        Public Overloads Property AllowModify As AllowModify

    End Class
End Namespace
