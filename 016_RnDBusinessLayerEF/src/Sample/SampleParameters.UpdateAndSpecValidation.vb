' Updates one stored sample parameter from an incoming stub and returns a DTO of the saved row.
' UpdateParameter loads the row, rounds the incoming values and copies their fields onto it. Only
' when the numeric or text value really changed does it fill in missing execution data, validate
' the value against spec sets A, B and C, log a ParameterUpdated event and add chart data points.
' Validation goes either through a custom function that writes the results into the DTO by
' property name, or through the standard comparison against spec, limit and target bounds. Input
' cells and localizable lookup values are handled after that, whether or not the value changed.
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.MethodDefinition
Imports RnD.Common.Utilities
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Model
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
    Partial Public Class SampleParameters
        Inherits SavableBusinessObject(Of ParameterStubBase, ParameterStub, ParameterFullDTO)
        Implements ISampleParameters

        ''' <summary>
        ''' The event EventType.ParameterUpdated (38) occurs:
        ''' -when the parameter's value is changed 
        ''' -at closure (also for non editable updates) for mandatory parameters (ParameterClass) that become mandatory in the solution (MANUALLY_ENTERED==True)
        ''' </summary>
        ''' <param name="aParameterToSave"></param>
        ''' <param name="aParameterUpdated"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function UpdateParameter(aParameterToSave As ParameterStub, aParameterUpdated As EventType) As ParameterFullDTO
            ' The row is found by its full key: sample, parameter group and its node, parameter
            ' and its node. A missing row is a general failure and nothing is changed.
            Dim lParameterToUpdate = Session.Context.RndvScPa.FindFast(Session.Context,
                                                                       aParameterToSave.SampleId,
                                                                       aParameterToSave.ParameterGroup,
                                                                       aParameterToSave.ParameterGroupNode,
                                                                       aParameterToSave.Parameter,
                                                                       aParameterToSave.ParameterNode)

            If lParameterToUpdate Is Nothing Then
                Throw New BusinessException(BusinessError.GenFail)
            End If

            'format the value: round to the number of decimals 
            aParameterToSave.FormatValues(ValueFormatter)

            ' The event type's description is written on every save, even when the value is
            ' unchanged and no event is logged below.
            lParameterToUpdate.WHAT = aParameterUpdated.GetDescription()
            lParameterToUpdate.DESCRIPTION = aParameterToSave.Description
            lParameterToUpdate.UNIT = aParameterToSave.Unit
            ' Execution start and end dates that are already stored are kept, so a later save
            ' cannot move them. The stub's dates only fill empty ones.
            lParameterToUpdate.EXEC_START_DATE = If(lParameterToUpdate.EXEC_START_DATE.HasValue, lParameterToUpdate.EXEC_START_DATE, aParameterToSave.ExecutionStartDate)
            lParameterToUpdate.EXEC_END_DATE = If(lParameterToUpdate.EXEC_END_DATE.HasValue, lParameterToUpdate.EXEC_END_DATE, aParameterToSave.ExecutionEndDate)
            lParameterToUpdate.EXECUTOR = aParameterToSave.Executor
            lParameterToUpdate.PLANNED_EXECUTOR = aParameterToSave.PlannedExecutor
            lParameterToUpdate.MANUALLY_ENTERED = aParameterToSave.ManuallyEntered
            lParameterToUpdate.ASSIGN_DATE = aParameterToSave.AssignDate
            lParameterToUpdate.MANUALLY_ADDED = aParameterToSave.ManuallyAdded
            lParameterToUpdate.FORMAT = aParameterToSave.Format
            lParameterToUpdate.TD_INFO = aParameterToSave.TD_INFO
            lParameterToUpdate.TD_INFO_UNIT = aParameterToSave.TD_INFO_UNIT
            lParameterToUpdate.CONFIRM_UID = aParameterToSave.ConfirmUid
            lParameterToUpdate.ALLOW_ANY_ME = aParameterToSave.AllowAnyMethod
            ' A missing delay is stored as 0, not as null.
            lParameterToUpdate.DELAY = If(aParameterToSave.Delay Is Nothing, 0, aParameterToSave.Delay.Value)
            lParameterToUpdate.DELAY_UNIT = aParameterToSave.DelayUnit
            lParameterToUpdate.MIN_NR_RESULTS = aParameterToSave.MinimumNumberOfResults
            lParameterToUpdate.CALC_METHOD = aParameterToSave.CalculationMethod
            lParameterToUpdate.CALC_CF = aParameterToSave.CalcCf
            lParameterToUpdate.ALARM_ORDER = aParameterToSave.AlarmOrder
            ' These copy the stub's validation flags onto the row. If the value changes below,
            ' they are overwritten by the validation result. Otherwise the stub's flags are saved
            ' as given.
            lParameterToUpdate.VALID_SPECSA = aParameterToSave.ValidSpecsA
            lParameterToUpdate.VALID_SPECSB = aParameterToSave.ValidSpecsB
            lParameterToUpdate.VALID_SPECSC = aParameterToSave.ValidSpecsC
            lParameterToUpdate.VALID_LIMITSA = aParameterToSave.ValidLimitA
            lParameterToUpdate.VALID_LIMITSB = aParameterToSave.ValidLimitB
            lParameterToUpdate.VALID_LIMITSC = aParameterToSave.ValidLimitC
            lParameterToUpdate.VALID_TARGETA = aParameterToSave.ValidTargetA
            lParameterToUpdate.VALID_TARGETB = aParameterToSave.ValidTargetB
            lParameterToUpdate.VALID_TARGETC = aParameterToSave.ValidTargetC
            lParameterToUpdate.LOG_EXCEPTIONS = aParameterToSave.LogExceptions
            lParameterToUpdate.PA_CLASS = aParameterToSave.ParameterClass
            lParameterToUpdate.LOG_HS = aParameterToSave.LogHistory

            ' check if value has been changed
            Dim lValueFCompare As Integer = Nullable.Compare(aParameterToSave.ValueF, lParameterToUpdate.VALUE_F)

            ' Client-zone time is read once, so start and end dates filled in by the same save get
            ' the same timestamp.
            Dim lNow As DateTimeOffset = TimeZone.ClientTimeZoneNow()
            Dim lParameter As New ParameterFullDTO 'entity with only changed values for validation

            ' Nullable.Compare treats two nulls as equal and a null as less than any number. VB's
            ' string <> treats Nothing and "" as equal, so clearing an empty text does not count
            ' as a change.
            If lValueFCompare <> 0 OrElse aParameterToSave.ValueS <> lParameterToUpdate.VALUE_S Then
                lParameterToUpdate.VALUE_F = aParameterToSave.ValueF
                lParameterToUpdate.VALUE_S = aParameterToSave.ValueS
                ' Only empty execution fields are filled, so an existing executor or date stays.
                ' For example, a first entry sets start, end and executor all at once.
                If Not lParameterToUpdate.EXEC_START_DATE.HasValue Then
                    lParameterToUpdate.EXEC_START_DATE = lNow
                End If
                If Not lParameterToUpdate.EXEC_END_DATE.HasValue Then
                    lParameterToUpdate.EXEC_END_DATE = lNow
                End If
                If Not lParameterToUpdate.EXECUTOR.HasValue Then
                    lParameterToUpdate.EXECUTOR = Session.User.UserId
                End If
                ' Modification is set to InTransition only when the value changed. An unchanged
                ' save leaves the stored state as it was.
                lParameterToUpdate.ALLOW_MODIFY = AllowModify.InTransition

                ' The DTO is filled from the row here so that custom validation sees the new value
                ' together with all copied fields.
                CustomMapper.Map(lParameterToUpdate, lParameter)

                'Value has changed, update or check SpecValidation and finally create the event
                Dim lValidateResult As ParameterValidationResultDTO = CustomValidate(lParameter)

                ' The custom result decides which path runs. With the standard path, spec sets
                ' without a linked spec row keep the flags copied from the stub.
                If lValidateResult.OverruleClientValidation Then
                    'Custom validation
                    ExecuteCustomSpecValidation(lValidateResult, lParameter, lParameterToUpdate)
                Else
                    'Default validation
                    ExecuteStandardSpecValidation(lParameterToUpdate)
                End If

                'Create the event
                InsertEvent(lParameterToUpdate, EventType.ParameterUpdated,
                                New CustomKeyValuePair(Of String, Object)("PR_VERSION", lParameterToUpdate.PR_VERSION),
                                New CustomKeyValuePair(Of String, Object)("SS_TO", Nothing))
                ' Data points are built from the DTO mapped before validation, so its validation
                ' flags may not yet reflect the results just stored on the row.
                Chart.CreateDatapoints(lParameter)
            End If

            'rounding result as in purge
            '... old behaviour: when the value was the same (oldvalue=newvalue), purge started from the old rounded value, otherwise purge started from the unrounded formula result
            '... new behaviour: purge starts always from the rounded value 
            Call MethodCells.ManageInputCells(aParameterToSave)

            ' Resolve the possible seq of the parameter (for localizable lookup)
            If aParameterToSave.ValueF.HasValue AndAlso Not String.IsNullOrWhiteSpace(lParameterToUpdate.FORMAT) Then
                ' The first character of FORMAT selects the format type, compared without case.
                ' "l" or "L" means the rest of the string lists lookup values. For example, a
                ' format of "Lxyz" gives "xyz" as the list, which is searched for the entry
                ' matching the numeric value.
                Dim lType As Char = Char.ToLower(lParameterToUpdate.FORMAT(0))
                If lType.Equals("l"c) Then
                    Dim lLookupValues As String = lParameterToUpdate.FORMAT.Substring(1)
                    Call Methods.ValueList.UpdateLocalizableLookUpValues(lParameterToUpdate, lLookupValues, Methods.ValueList.ResolveLookUpSeqFromNumVal(lLookupValues, aParameterToSave.ValueF.Value), False)
                End If
            End If

            ' The row is mapped again because validation and the lookup update changed it after
            ' the first mapping. This also fills the DTO when the value did not change.
            CustomMapper.Map(lParameterToUpdate, lParameter)

            'update the property Position from sample service input
            lParameter.Position = aParameterToSave.Position

            ' Position does not come from the stored row, so it is copied from the stub after
            ' mapping.
            Return lParameter
        End Function

        ''' <summary>
        ''' Execute custom spec validation for parameters without specs defined
        ''' </summary>
        ''' <param name="aParameterValidationResult"></param>
        ''' <param name="aParameter"></param>
        ''' <param name="aRndvScPa"></param>
        ''' <remarks></remarks>
        Private Sub ExecuteCustomSpecValidation(aParameterValidationResult As ParameterValidationResultDTO, aParameter As ParameterFullDTO, ByRef aRndvScPa As RndvScPa)
            ' Each key names a DTO property and its value is assigned by reflection. This lets the
            ' custom function set any of the validation fields without a fixed mapping.
            For Each validationspec In aParameterValidationResult.ValidationSpecs
                Dim propinfo As Reflection.PropertyInfo = aParameter.[GetType]().GetProperty(validationspec.Key)
                ' An unknown property name is logged and skipped, so one bad key does not stop the
                ' other assignments.
                If propinfo Is Nothing Then
                    Log.Warn(String.Format("Validation property name '{0}' returned from the validation custom function is not valid. Property will be ignored.", validationspec.Key))
                Else
                    ' The value is assigned as returned, so its type must fit the property's type
                    ' for SetValue to succeed.
                    propinfo.SetValue(aParameter, validationspec.Value)
                End If
            Next

            'Set the computed validation in the DB object for save
            aRndvScPa.VALID_SPECSA = aParameter.ValidSpecsA
            ' All nine validation fields are copied back, including ones the custom function did
            ' not set. Those keep the values mapped into the DTO from the row.
            aRndvScPa.VALID_SPECSB = aParameter.ValidSpecsB
            aRndvScPa.VALID_SPECSC = aParameter.ValidSpecsC

            ' The row's limit flags are taken from the DTO's ValidLimits properties.
            aRndvScPa.VALID_LIMITSA = aParameter.ValidLimitsA
            aRndvScPa.VALID_LIMITSB = aParameter.ValidLimitsB
            aRndvScPa.VALID_LIMITSC = aParameter.ValidLimitsC

            aRndvScPa.VALID_TARGETA = aParameter.ValidTargetA
            aRndvScPa.VALID_TARGETB = aParameter.ValidTargetB
            aRndvScPa.VALID_TARGETC = aParameter.ValidTargetC
        End Sub

        ''' <summary>
        ''' Execute standard spec validation
        ''' </summary>
        ''' <param name="aParameterToUpdate"></param>
        ''' <remarks></remarks>
        Private Sub ExecuteStandardSpecValidation(ByRef aParameterToUpdate As RndvScPa)
            ' The target bounds are reused by the A, B and C blocks, but each block sets both
            ' before using them, so no value carries over.
            Dim lHighTargetAbsValue As Double?, lLowTargetAbsValue As Double?

            'SpecA
            If aParameterToUpdate.VALUE_F IsNot Nothing AndAlso aParameterToUpdate.RndvScPaSpa IsNot Nothing Then
                ' Each spec set is checked only when there is a numeric value and a linked spec
                ' row. Otherwise its three flags stay as copied onto the row earlier.
                aParameterToUpdate.VALID_SPECSA = GetValidSpecValue(aParameterToUpdate.VALUE_F, aParameterToUpdate.RndvScPaSpa.LOW_SPEC, aParameterToUpdate.RndvScPaSpa.HIGH_SPEC)

                ' Limits are checked the same way as specs, each against its own low and high
                ' pair.
                aParameterToUpdate.VALID_LIMITSA = GetValidSpecValue(aParameterToUpdate.VALUE_F, aParameterToUpdate.RndvScPaSpa.LOW_LIMIT, aParameterToUpdate.RndvScPaSpa.HIGH_LIMIT)

                'Calculate absolute value of low and high target dev
                If aParameterToUpdate.RndvScPaSpa.REL_LOW_DEV = "0" Then
                    lLowTargetAbsValue = aParameterToUpdate.RndvScPaSpa.TARGET - aParameterToUpdate.RndvScPaSpa.LOW_DEV
                Else
                    Dim lLowTargetPercent = aParameterToUpdate.RndvScPaSpa.LOW_DEV / 100
                    lLowTargetAbsValue = aParameterToUpdate.RndvScPaSpa.TARGET * (1 - lLowTargetPercent)
                End If

                ' The high bound works the same way in the other direction. With TARGET 50 and
                ' HIGH_DEV 10, absolute gives 60 and relative gives 50 × 1.1 = 55.
                If aParameterToUpdate.RndvScPaSpa.REL_HIGH_DEV = "0" Then
                    lHighTargetAbsValue = aParameterToUpdate.RndvScPaSpa.TARGET + aParameterToUpdate.RndvScPaSpa.HIGH_DEV
                Else
                    Dim lHighTargetPercent = aParameterToUpdate.RndvScPaSpa.HIGH_DEV / 100
                    lHighTargetAbsValue = aParameterToUpdate.RndvScPaSpa.TARGET * (1 + lHighTargetPercent)
                End If

                'Validate the value to the computed specs
                aParameterToUpdate.VALID_TARGETA = GetValidSpecValue(aParameterToUpdate.VALUE_F, lLowTargetAbsValue, lHighTargetAbsValue)
            End If

            'SpecB
            If aParameterToUpdate.VALUE_F IsNot Nothing AndAlso aParameterToUpdate.RndvScPaSpb IsNot Nothing Then
                ' Spec set B repeats the steps of set A with its own spec row and writes only the
                ' B flags.
                aParameterToUpdate.VALID_SPECSB = GetValidSpecValue(aParameterToUpdate.VALUE_F, aParameterToUpdate.RndvScPaSpb.LOW_SPEC, aParameterToUpdate.RndvScPaSpb.HIGH_SPEC)

                aParameterToUpdate.VALID_LIMITSB = GetValidSpecValue(aParameterToUpdate.VALUE_F, aParameterToUpdate.RndvScPaSpb.LOW_LIMIT, aParameterToUpdate.RndvScPaSpb.HIGH_LIMIT)

                'Calculate absolute value of low and high target dev
                If aParameterToUpdate.RndvScPaSpb.REL_LOW_DEV = "0" Then
                    ' For B, REL_LOW_DEV "0" again means an absolute deviation from TARGET, and
                    ' any other value means a percentage.
                    lLowTargetAbsValue = aParameterToUpdate.RndvScPaSpb.TARGET - aParameterToUpdate.RndvScPaSpb.LOW_DEV
                Else
                    Dim lLowTargetPercent = aParameterToUpdate.RndvScPaSpb.LOW_DEV / 100
                    lLowTargetAbsValue = aParameterToUpdate.RndvScPaSpb.TARGET * (1 - lLowTargetPercent)
                End If

                If aParameterToUpdate.RndvScPaSpb.REL_HIGH_DEV = "0" Then
                    lHighTargetAbsValue = aParameterToUpdate.RndvScPaSpb.TARGET + aParameterToUpdate.RndvScPaSpb.HIGH_DEV
                Else
                    Dim lHighTargetPercent = aParameterToUpdate.RndvScPaSpb.HIGH_DEV / 100
                    lHighTargetAbsValue = aParameterToUpdate.RndvScPaSpb.TARGET * (1 + lHighTargetPercent)
                End If

                'Validate the value to the computed specs
                aParameterToUpdate.VALID_TARGETB = GetValidSpecValue(aParameterToUpdate.VALUE_F, lLowTargetAbsValue, lHighTargetAbsValue)
            End If

            'SpecC
            If aParameterToUpdate.VALUE_F IsNot Nothing AndAlso aParameterToUpdate.RndvScPaSpc IsNot Nothing Then
                ' Spec set C repeats the same steps with its own spec row and writes only the C
                ' flags.
                aParameterToUpdate.VALID_SPECSC = GetValidSpecValue(aParameterToUpdate.VALUE_F, aParameterToUpdate.RndvScPaSpc.LOW_SPEC, aParameterToUpdate.RndvScPaSpc.HIGH_SPEC)

                aParameterToUpdate.VALID_LIMITSC = GetValidSpecValue(aParameterToUpdate.VALUE_F, aParameterToUpdate.RndvScPaSpc.LOW_LIMIT, aParameterToUpdate.RndvScPaSpc.HIGH_LIMIT)

                'Calculate absolute value of low and high target dev
                If aParameterToUpdate.RndvScPaSpc.REL_LOW_DEV = "0" Then
                    ' For C, the same absolute-or-percentage rule is applied to the low and high
                    ' deviations.
                    lLowTargetAbsValue = aParameterToUpdate.RndvScPaSpc.TARGET - aParameterToUpdate.RndvScPaSpc.LOW_DEV
                Else
                    Dim lLowTargetPercent = aParameterToUpdate.RndvScPaSpc.LOW_DEV / 100
                    lLowTargetAbsValue = aParameterToUpdate.RndvScPaSpc.TARGET * (1 - lLowTargetPercent)
                End If

                If aParameterToUpdate.RndvScPaSpc.REL_HIGH_DEV = "0" Then
                    lHighTargetAbsValue = aParameterToUpdate.RndvScPaSpc.TARGET + aParameterToUpdate.RndvScPaSpc.HIGH_DEV
                Else
                    Dim lHighTargetPercent = aParameterToUpdate.RndvScPaSpc.HIGH_DEV / 100
                    lHighTargetAbsValue = aParameterToUpdate.RndvScPaSpc.TARGET * (1 + lHighTargetPercent)
                End If

                'Validate the value to the computed specs
                aParameterToUpdate.VALID_TARGETC = GetValidSpecValue(aParameterToUpdate.VALUE_F, lLowTargetAbsValue, lHighTargetAbsValue)
            End If
        End Sub

        ''' <summary>
        ''' Returns Greater above the high bound, Less below the low bound, and Undefined otherwise.
        ''' A value inside the range, or exactly on a bound, therefore gives Undefined. For example,
        ''' with low 10 and high 20: 25 gives Greater, 20 gives Undefined, 5 gives Less.
        ''' </summary>
        Private Function GetValidSpecValue(aValue As Double?, aLow As Double?, aHigh As Double?) As ValidationType
            Dim lValue = aValue

            ' A comparison with a null bound or value gives Nothing, which If treats as False, so
            ' a missing bound is never checked. The high bound is tested first, so if the bounds
            ' are reversed, a value exceeding both yields Greater.
            If lValue > aHigh AndAlso aHigh IsNot Nothing Then
                Return ValidationType.Greater
            End If

            If lValue < aLow AndAlso aLow IsNot Nothing Then
                Return ValidationType.Less
            End If

            Return ValidationType.Undefined
        End Function
    End Class
End Namespace
