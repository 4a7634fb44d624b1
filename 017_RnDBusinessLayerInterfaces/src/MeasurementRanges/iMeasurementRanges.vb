Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Model

Namespace MeasurementRanges
    ''' <summary>
    ''' Measurement range lookups per equipment or per method definition, each keyed by parent id
    ''' and version. HandleMeasurementRanges evaluates a value, with an optional dilution, for the
    ''' given method cell. Value and dilution are both nullable. The returned value is filled only
    ''' when an acceptable result was found.
    ''' </summary>
    Public Interface IMeasurementRanges

#Region "Methods"

        ''' <summary>
        ''' Returns the components to select from
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetComponents() As List(Of ComponentDTO)

        ''' <summary>
        ''' Returns the measurement ranges for the given equipment
        ''' </summary>
        ''' <param name="aParentId"></param>
        ''' <param name="aParentVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEquipmentMeasurementRanges(aParentId As Decimal, aParentVersion As Decimal) As List(Of MeasurementRangesDTO)

        ''' <summary>
        ''' Returns the measurement ranges for the given method definition
        ''' </summary>
        ''' <param name="aParentId"></param>
        ''' <param name="aParentVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMethodDefinitionMeasurementRanges(aParentId As Decimal, aParentVersion As Decimal) As List(Of MeasurementRangesDTO)

        ''' <summary>
        ''' Returns the measurement range limits and the validation types
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMeasurementRangeLimitsAndValidationTypes() As MeasurementRangesLimitsDTO

        ''' <summary>
        ''' Returns formatted value result. value is only set when an acceptable FormattedValueResult has been found, else only formatted mrv is returned.
        ''' used when only dilutions should be validated and not the value
        ''' </summary>
        Function HandleMeasurementRanges(aValue As Decimal?, aDilutionValue As Double?, aMethodCell As MethodCellHeaderDTO) As FormattedValueDTO

#End Region

    End Interface
End Namespace
