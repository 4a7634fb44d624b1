' Finds the measurement ranges that apply to a result cell and uses them to classify and format a
' raw result. Each range has four optional limits: low detection, low determination, high
' determination and high detection. HandleMeasurementRanges is the entry point. It gathers the
' limits with GetMeasurementRanges, then FormatResultMeasurementRanges scales them by the
' dilution, picks the crossed limit with DetectMeasurementLimit, and builds a numeric value (via a
' resolved custom function) and a display string. Equipment limits take precedence over method
' limits one limit at a time. The other public functions return lists of components, range rows
' and limit labels read through Session.Context.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports System.Runtime.CompilerServices
Imports RnD.BusinessLayer.Interfaces.MeasurementRanges
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Extensions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace MeasurementRanges

  ''' <summary>
  ''' Every database read in this class goes through Session.Context of the session passed to the
  ''' constructor.
  ''' </summary>
  Public Class MeasurementRanges
    Inherits BusinessObject
    Implements IMeasurementRanges

#Region "Constructor"
    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns every component row, unfiltered, as its CP id and SHORT_DESC name, sorted by name.
    ''' </summary>
    Public Function GetComponents() As List(Of ComponentDTO) Implements IMeasurementRanges.GetComponents

      Return Session.Context.RndvCp.Select(Function(x) New ComponentDTO With {.ID = x.CP, _
                                .ComponentName = x.SHORT_DESC}).OrderBy(Function(x) x.ComponentName).ToList

    End Function

    ''' <summary>
    ''' The limit labels returned here are the same strings used as suffixes in the formatted result
    ''' strings built below.
    ''' </summary>
    Public Function GetMeasurementRangeLimitsAndValidationTypes() As MeasurementRangesLimitsDTO Implements IMeasurementRanges.GetMeasurementRangeLimitsAndValidationTypes

      Return New MeasurementRangesLimitsDTO With {
        .ValidationTypes = GetValidationTypes(),
        .MeasurementRangeLimits = GetMeasurementRangesLimits()
      }

    End Function

    Public Function GetEquipmentMeasurementRanges(aParentId As Decimal, aParentVersion As Decimal) As List(Of MeasurementRangesDTO) Implements IMeasurementRanges.GetEquipmentMeasurementRanges
      ' Returns the equipment range rows for one equipment id and version, mapped by
      ' CustomMapper.RndvEqMr_Dto. An unknown pair gives an empty list.
      Dim lMeasurementRangesQuery = Session.Context.RndvEqMr.Where(Function(x) x.EQ = aParentId AndAlso x.VERSION = aParentVersion).Select(CustomMapper.RndvEqMr_Dto)
      Return lMeasurementRangesQuery.ToList
    End Function

    Public Function GetMethodDefinitionMeasurementRanges(aParentId As Decimal, aParentVersion As Decimal) As List(Of MeasurementRangesDTO) Implements IMeasurementRanges.GetMethodDefinitionMeasurementRanges
      ' Same shape as the equipment query, but it filters method range rows by method id (MT) and
      ' version.
      Dim lMeasurementRangesQuery = Session.Context.RndvMtMr.Where(Function(x) x.MT = aParentId AndAlso x.VERSION = aParentVersion) _
                                                            .Select(CustomMapper.RndvMtMr_Dto)
      Return lMeasurementRangesQuery.ToList
    End Function

#Region "Measurement Ranges Handling"

    ''' <summary>
    ''' A missing value returns an invalid result with no raw, decimal or string value set and skips
    ''' every database lookup.
    ''' </summary>
    Friend Function HandleMeasurementRanges(aValue As Decimal?, aDilutionValue As Double?, aMethodCell As MethodCellHeaderDTO) As FormattedValueDTO Implements IMeasurementRanges.HandleMeasurementRanges
      Dim lFormattedValue As New FormattedValueDTO With {
        .IsValid = False
      }

      If Not aValue.HasValue Then
        Return lFormattedValue
      Else
        Dim lMeasurementRanges = GetMeasurementRanges(aMethodCell)

        lFormattedValue = FormatResultMeasurementRanges(aValue, lMeasurementRanges, aMethodCell, aDilutionValue)

        Return lFormattedValue
      End If


    End Function

#End Region

    ''' <summary>
    ''' Multiplies all four limits by the dilution factor in place and returns the same object, so
    ''' the caller's DTO is changed. Null limits stay null, and a missing dilution leaves the DTO
    ''' untouched. For example, a low detection limit of 0.5 with dilution 10 becomes 5; calling
    ''' this twice on one DTO would give 50.
    ''' </summary>
    Friend Function ApplyDilutionOnMeasurementRanges(aDilutionValue As Double?, aMeasurementRanges As MeasurementRangesDTO) As MeasurementRangesDTO

      If aDilutionValue.HasValue Then
        With aMeasurementRanges
          .LDtct *= aDilutionValue.Value
          .LDtrm *= aDilutionValue.Value
          .HDtrm *= aDilutionValue.Value
          .HDtct *= aDilutionValue.Value
        End With
      End If

      Return aMeasurementRanges

    End Function

    ''' <summary>
    ''' Both overloads pass the cell's equipment, equipment version, component, method, method
    ''' version and parameter to the private lookup. There, Method and Version are read with .Value,
    ''' so they must be set.
    ''' </summary>
    Friend Function GetMeasurementRanges(aMethodCell As MethodCellHeaderDTO) As MeasurementRangesDTO

      Return GetMeasurementRanges(aMethodCell.Equipment, aMethodCell.EquipmentVersion, aMethodCell.Component, aMethodCell.Method, aMethodCell.Version, aMethodCell.Parameter)

    End Function

    Friend Function GetMeasurementRanges(aMethodCell As MethodCellStub) As MeasurementRangesDTO

      Return GetMeasurementRanges(aMethodCell.Equipment, aMethodCell.EquipmentVersion, aMethodCell.Component, aMethodCell.Method, aMethodCell.Version, aMethodCell.Parameter)

    End Function

    Friend Function FormatResultMeasurementRanges(aValue As Decimal?, aMeasurementRanges As MeasurementRangesDTO, aMethodCell As MethodCellHeaderDTO, aDilutionValue As Double?) As FormattedValueDTO

      ' Scaling has to happen before detection so the value is compared with the diluted limits.
      ' The string built below also shows the scaled limit, because aMeasurementRanges itself is
      ' changed.
      ApplyDilutionOnMeasurementRanges(aDilutionValue, aMeasurementRanges)
      Dim lLimitType = DetectMeasurementLimit(aValue, aMeasurementRanges)

      ' IsValid is True for every outcome here, crossed limits included. Only a missing value in
      ' HandleMeasurementRanges produces False.
      Dim lFormattedValue As New FormattedValueDTO With {
        .RawValue = aValue,
        .DecimalValue = GetFloatValueForLimit(aValue, aMethodCell, aMeasurementRanges, lLimitType),
        .StringValue = GetStringValueForLimit(aValue, aMethodCell, aMeasurementRanges, lLimitType),
        .IsValid = True
      }

      Return lFormattedValue

    End Function

    ''' <summary>
    ''' Checks run in a fixed order: low detection before low determination, and high detection
    ''' before high determination. With LDtct=1 and LDtrm=3, a value of 0.5 gives LowDetectionLimit
    ''' and 2 gives LowDeterminationLimit. With HDtrm=80 and HDtct=100, 90 gives
    ''' HighDeterminationLimit and 120 gives HighDetectionLimit. Comparisons are strict, so a value
    ''' equal to a limit is not out of range by it. Null limits are skipped, and a value must be
    ''' present when any limit is set.
    ''' </summary>
    Friend Function DetectMeasurementLimit(aValue As Decimal?, aMeasurementRanges As MeasurementRangesDTO) As MeasurementLimit

      If aMeasurementRanges.LDtct IsNot Nothing AndAlso Convert.ToDouble(aValue.Value) < aMeasurementRanges.LDtct.Value Then
        Return MeasurementLimit.LowDetectionLimit
      ElseIf aMeasurementRanges.LDtrm IsNot Nothing AndAlso Convert.ToDouble(aValue.Value) < aMeasurementRanges.LDtrm.Value Then
        Return MeasurementLimit.LowDeterminationLimit
      ElseIf aMeasurementRanges.HDtct IsNot Nothing AndAlso Convert.ToDouble(aValue.Value) > aMeasurementRanges.HDtct.Value Then
        Return MeasurementLimit.HighDetectionLimit
      ElseIf aMeasurementRanges.HDtrm IsNot Nothing AndAlso Convert.ToDouble(aValue.Value) > aMeasurementRanges.HDtrm.Value Then
        Return MeasurementLimit.HighDeterminationLimit
      Else
        Return MeasurementLimit.ReliableResult
      End If

    End Function

    Friend Function GetStringValueForLimit(aValue As Decimal?, aMethodCell As MethodCellHeaderDTO, aMeasurementRanges As MeasurementRangesDTO, aMeasurementLimit As MeasurementLimit) As String

      Return GetStringValueForLimit(aValue, aMethodCell.Format, aMeasurementRanges, aMeasurementLimit)

    End Function

    Friend Function GetStringValueForLimit(aValue As Decimal?, aMethodCell As MethodCellStub, aMeasurementRanges As MeasurementRangesDTO, aMeasurementLimit As MeasurementLimit) As String

      Return GetStringValueForLimit(aValue, aMethodCell.Format, aMeasurementRanges, aMeasurementLimit)

    End Function

    ''' <summary>
    ''' Wraps a caller-supplied, already formatted value with the prefix and label for the limit.
    ''' There is no ReliableResult case, so a reliable result reaches Case Else and throws.
    ''' </summary>
    Friend Function GetStringValueForLimit(aValue As String, aMeasurementLimit As MeasurementLimit) As String

      Dim lValue As New MeasurementRangeStringValue()

      Select Case aMeasurementLimit
        Case MeasurementLimit.LowDetectionLimit
          lValue.Value = aValue
          lValue.Prefix = ValidationType.Less
          lValue.Suffix = SystemConfiguration.LowDetectionLimit
        Case MeasurementLimit.LowDeterminationLimit
          lValue.Value = aValue
          lValue.Prefix = ValidationType.Less
          lValue.Suffix = SystemConfiguration.LowDeterminationLimit
        Case MeasurementLimit.HighDeterminationLimit
          lValue.Value = aValue
          lValue.Prefix = ValidationType.Greater
          lValue.Suffix = SystemConfiguration.HighDeterminationLimit
        Case MeasurementLimit.HighDetectionLimit
          lValue.Value = aValue
          lValue.Prefix = ValidationType.Greater
          lValue.Suffix = SystemConfiguration.HighDetectionLimit
        Case Else
          Throw New BusinessException(GetTranslatedException("LimitNotValid"))
      End Select

      Return lValue.ToString

    End Function

    ''' <summary>
    ''' Uses the same order and strict comparisons as DetectMeasurementLimit, but returns the
    ''' crossed limit value rather than its kind. When no limit is crossed it returns the value
    ''' itself as Double, or an empty Double? if the value is missing and no limit was compared.
    ''' </summary>
    Friend Function GetMeasurementLimit(aValue As Decimal?, aMeasurementRanges As MeasurementRangesDTO) As Double?

      If aMeasurementRanges.LDtct IsNot Nothing AndAlso Convert.ToDouble(aValue.Value) < aMeasurementRanges.LDtct.Value Then
        Return aMeasurementRanges.LDtct
      ElseIf aMeasurementRanges.LDtrm IsNot Nothing AndAlso Convert.ToDouble(aValue.Value) < aMeasurementRanges.LDtrm.Value Then
        Return aMeasurementRanges.LDtrm
      ElseIf aMeasurementRanges.HDtct IsNot Nothing AndAlso Convert.ToDouble(aValue.Value) > aMeasurementRanges.HDtct.Value Then
        Return aMeasurementRanges.HDtct
      ElseIf aMeasurementRanges.HDtrm IsNot Nothing AndAlso Convert.ToDouble(aValue.Value) > aMeasurementRanges.HDtrm.Value Then
        Return aMeasurementRanges.HDtrm
      Else
        Return If(aValue Is Nothing, New Double?(), Convert.ToDouble(aValue.Value))
      End If

    End Function

    Friend Function GetFloatValueForLimit(aValue As Decimal?, aMethodCell As MethodCellHeaderDTO, aMeasurementRanges As MeasurementRangesDTO, aMeasurementLimit As MeasurementLimit) As Decimal

      ' The custom function is resolved before the Select, so a missing "HandleMeasurementRanges"
      ' registration throws even when the result is reliable.
      Dim lHandleMeasurementRanges As IHandleMeasurementRanges = Session.CustomFunctionResolver.GetCustomFunction(Of IHandleMeasurementRanges)("HandleMeasurementRanges")

      If lHandleMeasurementRanges Is Nothing Then
        Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionShortDescNotFound"), GetType(IHandleMeasurementRanges).Name, "HandleMeasurementRanges"))
      End If

      ' The DTOs are turned into customization objects for the custom function. DirectCast raises
      ' InvalidCastException if the factory returns an object that does not implement the
      ' RnD.Model interface.
      Dim lMethodCell As RnD.Model.IMethodCell = DirectCast(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aMethodCell), RnD.Model.IMethodCell)
      Dim lMeasurementRanges As RnD.Model.IMeasurementRanges = DirectCast(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aMeasurementRanges), RnD.Model.IMeasurementRanges)

      ' Each crossed limit is handed to its own custom function method, which decides the stored
      ' number. For example, it may return the measured value or the limit value.
      Select Case aMeasurementLimit
        Case MeasurementLimit.LowDetectionLimit
          Return lHandleMeasurementRanges.GetValueOnLowDetectionLimit(aValue.Value, lMeasurementRanges, lMethodCell)
        Case MeasurementLimit.LowDeterminationLimit
          Return lHandleMeasurementRanges.GetValueOnLowDeterminationLimit(aValue.Value, lMeasurementRanges, lMethodCell)
        Case MeasurementLimit.HighDeterminationLimit
          Return lHandleMeasurementRanges.GetValueOnHighDeterminationLimit(aValue.Value, lMeasurementRanges, lMethodCell)
        Case MeasurementLimit.HighDetectionLimit
          Return lHandleMeasurementRanges.GetValueOnHighDetectionLimit(aValue.Value, lMeasurementRanges, lMethodCell)
        Case MeasurementLimit.ReliableResult
          ' A reliable result bypasses the custom function and keeps the raw value.
          Return aValue.Value
        Case Else
          Throw New BusinessException(GetTranslatedException("LimitNotValid"))
      End Select

    End Function

    ''' <summary>
    ''' Returns Nothing when the cell has no dilution. Otherwise it looks up the dilution cell by
    ''' the full key: sample, parameter group and node, parameter and node, method and node, and
    ''' dilution. Every one of those must have a value once Dilution is set.
    ''' </summary>
    Friend Function GetDilutionForCell(aMethodCell As MethodCellStub) As RndvScMeCell

      Dim lDilutionCell As RndvScMeCell

      lDilutionCell = Nothing

      If aMethodCell.Dilution IsNot Nothing Then
        lDilutionCell = Session.Context.RndvScMeCell.FindFast(Session.Context,
                                                               aMethodCell.SampleId.Value,
                                                               aMethodCell.ParameterGroup.Value,
                                                               aMethodCell.ParameterGroupNode.Value,
                                                               aMethodCell.Parameter.Value,
                                                               aMethodCell.ParameterNode.Value,
                                                               aMethodCell.Method.Value,
                                                               aMethodCell.MethodNode.Value,
                                                               aMethodCell.Dilution.Value)
      End If

      Return lDilutionCell

    End Function

    ''' <summary>
    ''' Builds one range DTO by merging equipment and method limits for the resolved component.
    ''' </summary>
    Private Function GetMeasurementRanges(aMethodCellEquipment As Decimal?, aMethodCellEquipmentVersion As Decimal?, aMethodCellComponent As Decimal?, aMethodCellMethod As Decimal?, aMethodCellVersion As Decimal?, aParentParameter As Decimal?) As MeasurementRangesDTO

      Dim lMeasurementRanges As New MeasurementRangesDTO

      Dim lComponent = GetComponent(aParentParameter, aMethodCellComponent)

      ' The equipment lookup happens only when both equipment id and version are known. Otherwise
      ' all four limits come from the method.
      If aMethodCellEquipment.HasValue AndAlso aMethodCellEquipmentVersion.HasValue Then
        Dim lEquipmentMR As RndvEqMr = Session.Context.RndvEqMr.FindFast(Session.Context,
                                                                              aMethodCellEquipment.Value,
                                                                              aMethodCellEquipmentVersion.Value,
                                                                              lComponent)
        If lEquipmentMR IsNot Nothing Then
          CustomMapper.Map(lEquipmentMR, lMeasurementRanges)

          ' A complete equipment row is final, so the method table is not queried.
          If lMeasurementRanges.LDtct IsNot Nothing AndAlso
            lMeasurementRanges.LDtrm IsNot Nothing AndAlso
            lMeasurementRanges.HDtrm IsNot Nothing AndAlso
            lMeasurementRanges.HDtct IsNot Nothing Then
            Return lMeasurementRanges
          End If
        End If
      End If

      ' Partial or absent equipment limits fall through to the method version row. If neither row
      ' exists, all four limits stay null, and DetectMeasurementLimit then reports ReliableResult.
      Dim lMethod_MR As RndvMtMr = Session.Context.RndvMtMr.FindFast(Session.Context,
                                                                     aMethodCellMethod.Value,
                                                                     aMethodCellVersion.Value,
                                                                     lComponent)

      If lMethod_MR IsNot Nothing Then
        ' Equipment values win limit by limit; only the gaps are filled from the method. For
        ' example, equipment LDtct=0.1 with everything else null, plus method limits
        ' 0.2/0.5/50/100, gives 0.1/0.5/50/100.
        lMeasurementRanges.LDtct = If(lMeasurementRanges.LDtct IsNot Nothing, lMeasurementRanges.LDtct, lMethod_MR.L_DETECTION_LIMIT)
        lMeasurementRanges.LDtrm = If(lMeasurementRanges.LDtrm IsNot Nothing, lMeasurementRanges.LDtrm, lMethod_MR.L_DETERM_LIMIT)
        lMeasurementRanges.HDtrm = If(lMeasurementRanges.HDtrm IsNot Nothing, lMeasurementRanges.HDtrm, lMethod_MR.H_DETERM_LIMIT)
        lMeasurementRanges.HDtct = If(lMeasurementRanges.HDtct IsNot Nothing, lMeasurementRanges.HDtct, lMethod_MR.H_DETECTION_LIMIT)
      End If

      Return lMeasurementRanges

    End Function

    ''' <summary>
    ''' Unlike the overload that takes a string, this one prints the crossed limit, formatted with
    ''' the cell's format, instead of the measured value. A reliable result returns just the
    ''' formatted value, with no prefix or label.
    ''' </summary>
    Private Function GetStringValueForLimit(aValue As Decimal?, aMethodCellFormat As String, aMeasurementRanges As MeasurementRangesDTO, aMeasurementLimit As MeasurementLimit) As String

      Dim lValue As New MeasurementRangeStringValue()

      Select Case aMeasurementLimit
        Case MeasurementLimit.LowDetectionLimit
          ' The Double limit is converted to Decimal so ValueFormatter applies the same format the
          ' cell uses for results. The limit read here is non-null, because DetectMeasurementLimit
          ' only reports limits it compared.
          lValue.Value = ValueFormatter.FormatResult(New Decimal(aMeasurementRanges.LDtct.Value), String.Empty, aMethodCellFormat).StringValue
          lValue.Prefix = ValidationType.Less
          lValue.Suffix = SystemConfiguration.LowDetectionLimit
        Case MeasurementLimit.LowDeterminationLimit
          lValue.Value = ValueFormatter.FormatResult(New Decimal(aMeasurementRanges.LDtrm.Value), String.Empty, aMethodCellFormat).StringValue
          lValue.Prefix = ValidationType.Less
          lValue.Suffix = SystemConfiguration.LowDeterminationLimit
        Case MeasurementLimit.HighDeterminationLimit
          lValue.Value = ValueFormatter.FormatResult(New Decimal(aMeasurementRanges.HDtrm.Value), String.Empty, aMethodCellFormat).StringValue
          lValue.Prefix = ValidationType.Greater
          lValue.Suffix = SystemConfiguration.HighDeterminationLimit
        Case MeasurementLimit.HighDetectionLimit
          lValue.Value = ValueFormatter.FormatResult(New Decimal(aMeasurementRanges.HDtct.Value), String.Empty, aMethodCellFormat).StringValue
          lValue.Prefix = ValidationType.Greater
          lValue.Suffix = SystemConfiguration.HighDetectionLimit
        Case MeasurementLimit.ReliableResult
          ' This is the only branch that formats aValue, so it is the only place the measured
          ' number appears in the string.
          Return ValueFormatter.FormatResult(aValue.Value, String.Empty, aMethodCellFormat).StringValue
        Case Else
          Throw New BusinessException(GetTranslatedException("LimitNotValid"))
      End Select

      Return lValue.ToString

    End Function

    ''' <summary>
    ''' Two entries in fixed order, Less then Greater, given as enum descriptions; these are the
    ''' prefixes used by MeasurementRangeStringValue.
    ''' </summary>
    Private Function GetValidationTypes() As List(Of String)

      Return New List(Of String) From {
        ValidationType.Less.GetDescription,
        ValidationType.Greater.GetDescription}

    End Function

    ''' <summary>
    ''' Four labels, ordered low detection, low determination, high determination, high detection.
    ''' </summary>
    Private Function GetMeasurementRangesLimits() As List(Of String)

      Return New List(Of String) From {
        SystemConfiguration.LowDetectionLimit,
        SystemConfiguration.LowDeterminationLimit,
        SystemConfiguration.HighDeterminationLimit,
        SystemConfiguration.HighDetectionLimit}

    End Function

    ''' <summary>
    ''' A component id of -1 combined with a parameter is resolved through the parameter row. The
    ''' result is the component whose SHORT_DESC equals the parameter's SHORT_DESC_MAIN.
    ''' </summary>
    Private Function GetComponent(aParameterId As Decimal?, aComponentId As Decimal?) As Decimal?

      Dim lParameterId As Decimal? = aParameterId

      If aComponentId.HasValue AndAlso aComponentId.Value = -1 AndAlso lParameterId.HasValue Then
        Dim lPR = Session.Context.RndvPr.FirstOrDefault(Function(x) x.PR = lParameterId.Value)
        If lPR IsNot Nothing Then
          ' If several components share that short description, FirstOrDefault returns whichever
          ' row the query yields first.
          Dim lComponent = Session.Context.RndvCp.FirstOrDefault(Function(x) x.SHORT_DESC = lPR.SHORT_DESC_MAIN)
          If lComponent IsNot Nothing Then Return lComponent.CP
        End If
      End If

      ' Any other input, or a -1 with no matching parameter or component, is returned unchanged,
      ' so -1 can reach the range lookups as is.
      Return aComponentId

    End Function

#End Region

#Region "Inner classes"

    ''' <summary>
    ''' Holds the three parts of a limit result string: the comparison prefix, the value text and
    ''' the limit label.
    ''' </summary>
    Public Class MeasurementRangeStringValue
      Public Property Suffix As String
      Public Property Prefix As ValidationType
      Public Property Value As String

      Public Overrides Function ToString() As String

        ' Joins the parts with single spaces as prefix description, value, label. A null Value or
        ' Suffix is concatenated as empty, leaving doubled spaces.
        Return Prefix.GetDescription + " " + Value + " " + Suffix

      End Function
    End Class

#End Region

  End Class

End Namespace
