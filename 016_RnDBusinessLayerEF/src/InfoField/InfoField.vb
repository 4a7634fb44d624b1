' Runs validation custom functions, resolved by name, against one info card held in a parent DTO,
' and turns their verdict into an InfoFieldValidationResult. Each id-based entry point first finds
' the card DTO through GetInfoCard and, for cell and field checks, the field DTO through
' GetEditedField, then resolves the function and hands everything to an overload that does the
' work. That overload builds a live info card instance, switches off data-layer synchronization,
' turns on change tracking on the edited object, and runs the function inside a stopwatch scope.
' It then reads any values the function assigned back out of the change set.
' Session.SaveChangesDisabled is raised for the whole run and lowered in Finally, and any failure
' is logged and rethrown as a translated BusinessException.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Infos
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.Belmebex
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.CustomFunctionTypes
Imports RnD.BusinessLayer.EF.Utilities

Namespace InfoField
	Partial Public Class InfoField
		Inherits RnD.BusinessLayer.EF.Base.BusinessObject
		Implements RnD.BusinessLayer.Interfaces.InfoField.IInfoField

		''' <summary>
		''' Shared by every instance and set once by the shared constructor. It is used only in the
		''' Catch blocks, to record the failing function together with the original exception before
		''' that exception is replaced by a BusinessException.
		''' </summary>
		Private Shared ReadOnly Log As LorriVio.Logger.ILog

		''' <summary>
		''' Runs once, before the type is first used, so Log is ready before any validation method
		''' can reach a Catch block.
		''' </summary>
		Shared Sub New()
			Log = LorriVio.Logger.LogManager.GetLogger(GetType(InfoField))
		End Sub

		''' <summary>
		''' Friend, so only code in the same assembly can create this object. The session it
		''' receives is the one whose SaveChangesDisabled flag and CustomizationObjectFactory the
		''' methods below use.
		''' </summary>
		Friend Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

		''' <summary>
		''' String form of the interface member. It deserializes the parent into IHasInfoCards and
		''' forwards to the typed overload, so both interface members share one implementation and
		''' one set of failure rules.
		''' </summary>
		Friend Function ValidateInfoField(aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aTargetCf As String, aParentDTO As String) As InfoFieldValidationResult Implements RnD.BusinessLayer.Interfaces.InfoField.IInfoField.ValidateInfoField
			Dim lParentDTO = aParentDTO.Deserialize(Of RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards)()
			Return Me.ValidateInfoField(aInfoFieldId, aInfoFieldNodeNumber, aInfoCardId, aInfoCardNodeNumber, aTargetCf, lParentDTO)
		End Function

		''' <summary>
		''' Returns Nothing when aTargetCf resolves to no function. Otherwise it returns a result
		''' whose verdict comes from the function and whose value fields come from the edited
		''' field's change set. aInfoFieldId and aInfoFieldNodeNumber must have values: reading
		''' .Value on an empty Decimal? throws InvalidOperationException.
		''' </summary>
		Public Function ValidateInfoField(aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aTargetCf As String, aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards) As InfoFieldValidationResult Implements RnD.BusinessLayer.Interfaces.InfoField.IInfoField.ValidateInfoField

			' This lookup runs before the function is checked, so a card that is missing from the
			' parent raises BusinessException even when aTargetCf resolves to nothing.
			Dim lInfoCardDto As InfoCardFullDTO = GetInfoCard(aInfoCardId, aInfoCardNodeNumber, aParentDTO)
			' A Nothing result here skips the whole block and leads to the final Return Nothing.
			Dim lInstance As CustomFunctionTypes.IInfoFieldValidationFunction(Of IInfoCard) = CustomFunctionResolver.GetCustomFunction(Of IInfoFieldValidationFunction(Of IInfoCard))(aTargetCf)
			' Built from the parent DTO and passed to GetInfoCardInstance, so the live card is
			' created in the context of that parent.
			Dim lCustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aParentDTO)
			If Not lInstance Is Nothing Then

				Dim lInfoCard As IInfoCard
				' Starting at Nothing means that when Execute returns Nothing, the mapping block
				' below is skipped and a default-constructed result is returned.
				Dim lResult As ValidationResult(Of IInfoCard) = Nothing

				'this operation doesn't get commited therefore we need to disable save changes
				Session.SaveChangesDisabled = True

				' The Finally clause sets SaveChangesDisabled back to False whether the function
				' succeeds or throws, so one failed validation cannot leave the session unable to
				' save.
				Try
					' The custom function works on this live object rather than on the DTO; the
					' DTO only seeds it.
					lInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(lInfoCardDto, lCustomizationObject)

					' With synchronization off on the card and on every field, edits made by the
					' function stay in memory. Change tracking on each field records which
					' properties were written, and the read-back below depends on that. Cast
					' throws InvalidCastException if a field does not implement
					' IHasChangeTracking, and that exception is wrapped by the Catch.
					lInfoCard.DataLayerSyncronizationEnabled = False
					For Each iInfoField As IHasChangeTracking In lInfoCard.InfoFields.Cast(Of IHasChangeTracking)()
						iInfoField.DataLayerSyncronizationEnabled = False
						iInfoField.ChangeTrackingEnabled = True
					Next

					' The scope is disposed even when Execute throws, so the timing is closed on
					' both paths.
					Using stopWatch = New CustomCodeStopwatchScope(Session, lInstance)
						' An empty aInfoFieldId or aInfoFieldNodeNumber throws here, inside the
						' Try, and therefore surfaces as the translated BusinessException rather
						' than as InvalidOperationException.
						lResult = lInstance.Execute(aInfoFieldId.Value, aInfoFieldNodeNumber.Value, lInfoCard)
					End Using

					' Synchronization comes back on only after Execute has returned. The change
					' sets read below were filled while synchronization was off.
					lInfoCard.DataLayerSyncronizationEnabled = True
					For Each lInfoField In lInfoCard.InfoFields
						lInfoField.DataLayerSyncronizationEnabled = True
					Next

				Catch ex As Exception
					' The logged text is fixed English and carries the exception. The thrown
					' message is built from the translated "CustomFunctionInvocationFailed"
					' template, with the same two values as its arguments.
					Dim lMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", aTargetCf, GetType(IInfoFieldValidationFunction(Of IInfoCard)).Name)
					Log.Error(lMessage, ex)
					' The new exception is created without an inner exception, so the original
					' cause is available only in the log.
					Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aTargetCf, GetType(IInfoFieldValidationFunction(Of IInfoCard)).Name))
				Finally
					Session.SaveChangesDisabled = False
				End Try

				' This result is never Nothing, which sets it apart from the no-function case.
				' When lResult is Nothing, every field keeps its default.
				Dim lDtoResult As InfoFieldValidationResult = New InfoFieldValidationResult
				If Not lResult Is Nothing Then
					Dim lInstanceWithValueAssigned As IInfoCard

					' A ValidatedInstance supplied by the function takes precedence. Otherwise the
					' card that was handed in is used, because its tracked fields already hold the
					' function's writes.
					If Not lResult.ValidatedInstance Is Nothing Then
						lInstanceWithValueAssigned = lResult.ValidatedInstance
					Else
						lInstanceWithValueAssigned = lInfoCard
					End If

					' SetValue stays False unless one of the two tracked keys below is present.
					lDtoResult.SetValue = False

					If Not lInstanceWithValueAssigned Is Nothing Then

						' The field is matched by node number alone, not by id. First throws if no
						' field matches, and DirectCast throws if the field is not tracked. Both
						' of these happen outside the Try, so they are not wrapped in a
						' BusinessException.
						Dim lInfoFieldAssigned As IHasChangeTracking = DirectCast(lInstanceWithValueAssigned.InfoFields.First(Function(x) x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber.Value), IHasChangeTracking)

						' "InfoFieldValue" carries the text value. It and "InfoFieldValueF" are
						' checked independently, so both value fields can be filled in one call.
						If lInfoFieldAssigned.ChangeSet.ContainsKey("InfoFieldValue") Then
							lDtoResult.StringValue = lInfoFieldAssigned.ChangeSet("InfoFieldValue")
							lDtoResult.SetValue = True
						End If

						If lInfoFieldAssigned.ChangeSet.ContainsKey("InfoFieldValueF") Then
							lDtoResult.NumericValue = If(lInfoFieldAssigned.ChangeSet("InfoFieldValueF") Is Nothing, New Double?, Convert.ToDouble(lInfoFieldAssigned.ChangeSet("InfoFieldValueF")))

							lDtoResult.SetValue = True
						End If
					End If

					' The verdict fields are copied whether or not a value was assigned.
					lDtoResult.Dialog = lResult.Dialog
					lDtoResult.ShowNotification = lResult.ShowNotification
					lDtoResult.Valid = lResult.Valid
					lDtoResult.ValidationMessage = lResult.ValidationMessage
					lDtoResult.ValueAfterValidation = lResult.ValueAfterValidation
				End If

				Return lDtoResult

			End If
			' Reached only when aTargetCf resolved to no function.
			Return Nothing
		End Function


		''' <summary>
		''' Validates one grid cell of a parameter specification inside the edited field's PPSG.
		''' There are three paths. If aAttributeId is set, only that attribute is validated.
		''' Otherwise, if PPSGCellUtilities treats aParameterProperty as numeric, the numeric check
		''' runs. Anything else is validated as a string. Returns Nothing when aValidationFunction
		''' is Nothing.
		''' </summary>
		Friend Function ValidatePPSGCell(aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, aInfoField As InfoFieldDTO, aInfoCard As InfoCardFullDTO, aValidationFunction As IParameterProfileGridValidationFunction, aParameterSequence As Decimal?, aParameterProperty As String, aAttributeId As Decimal?, aNewValue As Double?, aOldValue As Double?, aStringNewValue As String, aStringOldValue As String) As InfoFieldValidationResult

			' Computed before the Nothing check, so it runs even when no function is supplied.
			Dim lCustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aParentDTO)
			Dim lEditedInfoField As IInfoField = Nothing
			Dim lEditedParameterSpecification As IParameterSpecification = Nothing
			If Not aValidationFunction Is Nothing Then
				Session.SaveChangesDisabled = True

				Dim lInfoCard As IInfoCard
				Dim lResult As InfoFieldValidationResult
				Try
					lInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(aInfoCard, lCustomizationObject)

					lInfoCard.DataLayerSyncronizationEnabled = False
					' Every field loses synchronization, and the edited field is the one whose
					' node number equals the DTO's. If no field matches,
					' lEditedParameterSpecification stays Nothing; the next statements then throw
					' NullReferenceException, which the Catch turns into BusinessException.
					For Each lInfoField In lInfoCard.InfoFields
						lInfoField.DataLayerSyncronizationEnabled = False
						If lInfoField.InfoFieldNodeNumber = aInfoField.InfoFieldNodeNumber Then
							lEditedInfoField = lInfoField
							' aParameterSequence must have a value, and exactly one sequence is
							' expected to match. First throws when none does.
							lEditedParameterSpecification = lEditedInfoField.PPSG.ParameterSpecifications.First(Function(x) x.Sequence = aParameterSequence.Value)
						End If
					Next

					' Tracking on the specification makes every property the function assigns
					' appear in ChangeSet under its property name. The numeric and string paths
					' read those names back.
					Dim lTrackedParameterSpecification As IHasChangeTracking = lEditedParameterSpecification
					lTrackedParameterSpecification.ChangeTrackingEnabled = True
					lTrackedParameterSpecification.DataLayerSyncronizationEnabled = False

					' An attribute id overrides aParameterProperty entirely. The property name
					' plays no part on this path.
					If aAttributeId.HasValue Then
						' The attribute is looked up by ID among the chosen specification's
						' attributes. A missing id makes First throw, and that exception is
						' wrapped by the Catch.
						Dim lAttributeToValidate As RnD.Model.IAttribute = lEditedParameterSpecification.Attributes.First(Function(x) x.ID.Value = aAttributeId.Value)

						' On this path only the attribute is tracked for read-back, and only its
						' "Value" key is mapped onto the result.
						Dim lTrackedAttribute As IHasChangeTracking = lAttributeToValidate
						lTrackedAttribute.DataLayerSyncronizationEnabled = False
						lTrackedAttribute.ChangeTrackingEnabled = True

						'call ValiateAttribute
						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							' GetResult copies only the verdict, and the value fields are filled
							' from the change set afterwards. A Nothing return from the function
							' makes GetResult throw, which is wrapped as BusinessException.
							lResult = GetResult(aValidationFunction.ValidateAttribute(aStringNewValue, aStringOldValue, lAttributeToValidate, lEditedParameterSpecification, lEditedInfoField, lInfoCard))
						End Using

						' Only the "Value" entry counts. It becomes StringValue and sets SetValue.
						If lTrackedAttribute.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedAttribute.ChangeSet
								If changeItem.Key = "Value" Then
									lResult.StringValue = changeItem.Value
									lResult.SetValue = True
								End If
							Next
						End If

						'                              value validation
					ElseIf PPSGCellUtilities.IsNumericProperty(aParameterProperty) Then
						' The parsing below sits inside the scope, so its time is counted with the
						' custom function.
						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							' When no numeric value arrives, the text is parsed with the current
							' culture. For example, a new value of Nothing with text "12.5" passes
							' 12.5 to the function, while text that does not parse leaves
							' aNewValue as Nothing.
							If Not aNewValue.HasValue Then
								Dim ld As Double
								If Double.TryParse(aStringNewValue, ld) Then
									aNewValue = ld
								End If
							End If
							lResult = GetResult(aValidationFunction.ValidateNumericCell(aNewValue, aOldValue, aParameterProperty, lEditedParameterSpecification, lEditedInfoField, lInfoCard))
						End Using

						' Two keys are read back. For a property named X, the key X fills
						' NumericValue, and the key StringX fills StringValue.
						If lTrackedParameterSpecification.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedParameterSpecification.ChangeSet
								If changeItem.Key = aParameterProperty Then
									lResult.NumericValue = If(changeItem.Value Is Nothing, New Double?, Convert.ToDouble(changeItem.Value))
									lResult.SetValue = True
								End If

								If changeItem.Key = "String" + aParameterProperty Then
									lResult.StringValue = changeItem.Value
									lResult.SetValue = True
								End If
							Next
						End If

					Else
						'string cell
						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							' String path: the old and new text are passed through unchanged.
							lResult = GetResult(aValidationFunction.ValidateStringCell(aStringNewValue, aStringOldValue, aParameterProperty, lEditedParameterSpecification, lEditedInfoField, lInfoCard))
						End Using

						' Only the exact property name is mapped here; a "String"-prefixed key is
						' ignored on this path.
						If lTrackedParameterSpecification.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedParameterSpecification.ChangeSet
								If changeItem.Key = aParameterProperty Then
									lResult.StringValue = changeItem.Value
									lResult.SetValue = True
								End If
							Next
						End If
					End If

					' Reached only when the selected path completes without throwing.
					lInfoCard.DataLayerSyncronizationEnabled = True
					For Each lInfoField In lInfoCard.InfoFields
						lInfoField.DataLayerSyncronizationEnabled = True
					Next

				Catch ex As Exception
					' The function's ShortDescription identifies it here, because this overload
					' receives the function object and not its name.
					Dim lMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", aValidationFunction.ShortDescription, GetType(IParameterProfileGridValidationFunction).Name)
					Log.Error(lMessage, ex)
					Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aValidationFunction.ShortDescription, GetType(IParameterProfileGridValidationFunction).Name))
				Finally
					Session.SaveChangesDisabled = False
				End Try

				' Never Nothing at this point: every path that reaches here assigned a result
				' through GetResult.
				Return lResult
			End If
			Return Nothing
		End Function

		''' <summary>
		''' The card and field DTOs are looked up by both id and node number, and either lookup
		''' raises BusinessException when nothing matches. The function is then resolved from
		''' aTargetCf. If the name resolves to nothing, the overload it forwards to returns Nothing.
		''' </summary>
		Friend Function ValidatePPSGCell(aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aParameterSequence As Decimal?, aParameterProperty As String, aAttributeId As Decimal?, aTargetCf As String, aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, aNewValue As Double?, aOldValue As Double?, aStringNewValue As String, aStringOldValue As String) As InfoFieldValidationResult

			'prepare LFunction and Infocards
			Dim lInfoCard = GetInfoCard(aInfoCardId, aInfoCardNodeNumber, aParentDTO)
			Dim lInfoField = GetEditedField(aInfoFieldId, aInfoFieldNodeNumber, lInfoCard)
			Dim lValidationFunction = CustomFunctionResolver.GetCustomFunction(Of IParameterProfileGridValidationFunction)(aTargetCf)

			Return ValidatePPSGCell(aParentDTO, lInfoField, lInfoCard, lValidationFunction, aParameterSequence, aParameterProperty, aAttributeId, aNewValue, aOldValue, aStringNewValue, aStringOldValue)
		End Function

		''' <summary>
		''' Same flow as ValidatePPSGCell, applied to one specification component of the edited
		''' field's ComponentList. There are four paths: an attribute, a numeric property, a
		''' nullable-bool property, and a string property. Numeric values are Decimal rather than
		''' Double.
		''' </summary>
		Friend Function ValidateSpecificationComponentCell(aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, aInfoField As InfoFieldDTO, aInfoCard As InfoCardFullDTO, aValidationFunction As IComponentListValidationFunction, aUniqueIdentifier As Decimal?, aComponentProperty As String, aAttributeId As Decimal?, aNewValue As Decimal?, aOldValue As Decimal?, aStringNewValue As String, aStringOldValue As String) As InfoFieldValidationResult

			Dim lCustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aParentDTO)
			Dim lEditedInfoField As IInfoField = Nothing
			Dim lEditedSpecificationComponent As ISpecificationComponent = Nothing
			If Not aValidationFunction Is Nothing Then
				Session.SaveChangesDisabled = True

				Dim lInfoCard As IInfoCard
				Dim lResult As InfoFieldValidationResult
				Try
					lInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(aInfoCard, lCustomizationObject)

					lInfoCard.DataLayerSyncronizationEnabled = False
					For Each lInfoField In lInfoCard.InfoFields
						lInfoField.DataLayerSyncronizationEnabled = False
						If lInfoField.InfoFieldNodeNumber = aInfoField.InfoFieldNodeNumber Then
							lEditedInfoField = lInfoField
							' The component is matched with Identifier.Equals against
							' aUniqueIdentifier. First throws when nothing matches, and the Catch
							' wraps that.
							lEditedSpecificationComponent = lEditedInfoField.ComponentList.Components.First(Function(x) x.Identifier.Equals(aUniqueIdentifier))
						End If
					Next

					' Despite its name, this variable holds the component. Tracking it makes
					' property writes by the function visible in ChangeSet.
					Dim lTrackedParameterSpecification As IHasChangeTracking = lEditedSpecificationComponent
					lTrackedParameterSpecification.ChangeTrackingEnabled = True
					lTrackedParameterSpecification.DataLayerSyncronizationEnabled = False

					If aAttributeId.HasValue Then
						Dim lAttributeToValidate As RnD.Model.IAttribute = lEditedSpecificationComponent.Attributes.First(Function(x) x.ID.Value = aAttributeId.Value)

						Dim lTrackedAttribute As IHasChangeTracking = lAttributeToValidate
						lTrackedAttribute.DataLayerSyncronizationEnabled = False
						lTrackedAttribute.ChangeTrackingEnabled = True

						'call ValiateAttribute
						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							' Only the attribute's "Value" entry is read back below; the
							' component's own change set is not consulted on this path.
							lResult = GetResult(aValidationFunction.ValidateAttribute(aStringNewValue, aStringOldValue, lAttributeToValidate, lEditedSpecificationComponent, lEditedInfoField, lInfoCard))
						End Using

						If lTrackedAttribute.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedAttribute.ChangeSet
								If changeItem.Key = "Value" Then
									lResult.StringValue = changeItem.Value
									lResult.SetValue = True
								End If
							Next
						End If

						'                              value validation
					ElseIf ComponentCellUtilities.IsNumericProperty(aComponentProperty) Then
						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							' Parses the text with Decimal.TryParse when no numeric value arrives.
							' For example, text "3" becomes 3D, and text that does not parse
							' leaves Nothing.
							If Not aNewValue.HasValue Then
								Dim ld As Decimal
								If Decimal.TryParse(aStringNewValue, ld) Then
									aNewValue = ld
								End If
							End If
							lResult = GetResult(aValidationFunction.ValidateNumericCell(aNewValue, aOldValue, aComponentProperty, lEditedSpecificationComponent, lEditedInfoField, lInfoCard))
						End Using

						If lTrackedParameterSpecification.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedParameterSpecification.ChangeSet
								If changeItem.Key = aComponentProperty Then
									' A Nothing entry becomes an empty Decimal?; any other value
									' goes through Convert.ToDecimal.
									lResult.NumericValue = If(changeItem.Value Is Nothing, New Decimal?, Convert.ToDecimal(changeItem.Value))
									lResult.SetValue = True
								End If

								If changeItem.Key = "String" + aComponentProperty Then
									lResult.StringValue = changeItem.Value
									lResult.SetValue = True
								End If
							Next
						End If
					ElseIf ComponentCellUtilities.IsNullableBoolProperty(aComponentProperty) Then
						' Maps text to the three-state value. Nothing becomes Undefined. Text
						' equal to NullableBool.True's name, ignoring case, becomes True. Any
						' other text, including an empty string, becomes False. For example,
						' "TRUE" maps to True and "yes" maps to False.
						Dim lOldValue As NullableBool = If(aStringOldValue IsNot Nothing, If(aStringOldValue.ToLower = NullableBool.True.ToString.ToLower(), NullableBool.True, NullableBool.False), NullableBool.Undefined)
						Dim lNewValue As NullableBool = If(aStringNewValue IsNot Nothing, If(aStringNewValue.ToLower = NullableBool.True.ToString.ToLower(), NullableBool.True, NullableBool.False), NullableBool.Undefined)

						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							lResult = GetResult(aValidationFunction.ValidateBooleanCell(lNewValue, lOldValue, aComponentProperty, lEditedSpecificationComponent, lEditedInfoField, lInfoCard))
						End Using

						If lTrackedParameterSpecification.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedParameterSpecification.ChangeSet
								If changeItem.Key = aComponentProperty Then
									' If the stored value cannot be converted, the exception is
									' swallowed and lValue stays Undefined.
									Dim lValue As NullableBool = NullableBool.Undefined
									Try
										lValue = CType(changeItem.Value, NullableBool)
									Catch ex As Exception
									End Try
									' Undefined and False both come out as "false", and only True
									' gives "true". The returned text is therefore always one of
									' those two lower-case words.
									lResult.StringValue = If(lValue = NullableBool.True, NullableBool.True, NullableBool.False).ToString.ToLower()
									lResult.SetValue = True
								End If
							Next
						End If
					Else
						'string cell
						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							lResult = GetResult(aValidationFunction.ValidateStringCell(aStringNewValue, aStringOldValue, aComponentProperty, lEditedSpecificationComponent, lEditedInfoField, lInfoCard))
						End Using

						If lTrackedParameterSpecification.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedParameterSpecification.ChangeSet
								If changeItem.Key = aComponentProperty Then
									lResult.StringValue = changeItem.Value
									lResult.SetValue = True
								End If
							Next
						End If
					End If

					' Reached only when the selected path completes without throwing.
					lInfoCard.DataLayerSyncronizationEnabled = True
					For Each lInfoField In lInfoCard.InfoFields
						lInfoField.DataLayerSyncronizationEnabled = True
					Next

				Catch ex As Exception
					Dim lMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", aValidationFunction.ShortDescription, GetType(IComponentListValidationFunction).Name)
					Log.Error(lMessage, ex)
					Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aValidationFunction.ShortDescription, GetType(IComponentListValidationFunction).Name))
				Finally
					Session.SaveChangesDisabled = False
				End Try

				Return lResult
			End If
			Return Nothing
		End Function

		Friend Function ValidateSpecificationComponentCell(aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aUniqueIdentifier As Decimal?, aComponentProperty As String, aAttributeId As Decimal?, aTargetCustomFunction As String, aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, aNewValue As Decimal?, aOldValue As Decimal?, aStringNewValue As String, aStringOldValue As String) As InfoFieldValidationResult

			'prepare LFunction and Infocards
			Dim lInfoCard = GetInfoCard(aInfoCardId, aInfoCardNodeNumber, aParentDTO)
			Dim lInfoField = GetEditedField(aInfoFieldId, aInfoFieldNodeNumber, lInfoCard)
			Dim lValidationFunction = CustomFunctionResolver.GetCustomFunction(Of IComponentListValidationFunction)(aTargetCustomFunction)

			Return ValidateSpecificationComponentCell(aParentDTO, lInfoField, lInfoCard, lValidationFunction, aUniqueIdentifier, aComponentProperty, aAttributeId, aNewValue, aOldValue, aStringNewValue, aStringOldValue)
		End Function

		''' <summary>
		''' Validates one bill-of-material item of the edited field, which is matched by BomItemId.
		''' There are five paths: an attribute, a numeric property, a nullable-bool property, a
		''' plain bool property, and a string property, chosen in that order through
		''' BomCellUtilities. Returns Nothing when aValidationFunction is Nothing.
		''' </summary>
		Friend Function ValidateBomCell(aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, aInfoField As InfoFieldDTO, aInfoCard As InfoCardFullDTO, aValidationFunction As IBillOfMaterialValidationFunction, aUniqueIdentifier As Decimal?, aBomProperty As String, aAttributeId As Decimal?, aNewValue As Decimal?, aOldValue As Decimal?, aStringNewValue As String, aStringOldValue As String) As InfoFieldValidationResult

			Dim lCustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aParentDTO)
			Dim lEditedInfoField As IInfoField = Nothing
			Dim lEditedBomItem As ISpecificationBomItem = Nothing
			If Not aValidationFunction Is Nothing Then
				Session.SaveChangesDisabled = True

				Dim lInfoCard As IInfoCard
				Dim lResult As InfoFieldValidationResult
				Try
					lInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(aInfoCard, lCustomizationObject)

					lInfoCard.DataLayerSyncronizationEnabled = False
					For Each lInfoField In lInfoCard.InfoFields
						lInfoField.DataLayerSyncronizationEnabled = False
						If lInfoField.InfoFieldNodeNumber = aInfoField.InfoFieldNodeNumber Then
							lEditedInfoField = lInfoField
							' First throws when no item's BomItemId equals aUniqueIdentifier, and
							' that exception is wrapped by the Catch.
							lEditedBomItem = lEditedInfoField.BillOfMaterial.BomItems.First(Function(x) x.BomItemId.Equals(aUniqueIdentifier))
						End If
					Next

					' The tracked object is the item itself; the property paths read its ChangeSet
					' back by property name.
					Dim lTrackedParameterSpecification As IHasChangeTracking = lEditedBomItem
					lTrackedParameterSpecification.ChangeTrackingEnabled = True
					lTrackedParameterSpecification.DataLayerSyncronizationEnabled = False

					If aAttributeId.HasValue Then
						Dim lAttributeToValidate As RnD.Model.IAttribute = lEditedBomItem.Attributes.First(Function(x) x.ID.Value = aAttributeId.Value)

						Dim lTrackedAttribute As IHasChangeTracking = lAttributeToValidate
						lTrackedAttribute.DataLayerSyncronizationEnabled = False
						lTrackedAttribute.ChangeTrackingEnabled = True

						'call ValiateAttribute
						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							' As in the other cell checks, only the attribute's "Value" entry is
							' mapped onto the result.
							lResult = GetResult(aValidationFunction.ValidateAttribute(aStringNewValue, aStringOldValue, lAttributeToValidate, lEditedBomItem, lEditedInfoField, lInfoCard))
						End Using

						If lTrackedAttribute.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedAttribute.ChangeSet
								If changeItem.Key = "Value" Then
									lResult.StringValue = changeItem.Value
									lResult.SetValue = True
								End If
							Next
						End If

					Else
						'value validation
						If BomCellUtilities.IsNumericProperty(aBomProperty) Then
							Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
								If Not aNewValue.HasValue Then
									Dim ld As Decimal
									' A Nothing numeric value is replaced by the parsed text when
									' the text parses; otherwise it stays Nothing.
									If Decimal.TryParse(aStringNewValue, ld) Then
										aNewValue = ld
									End If
								End If
								lResult = GetResult(aValidationFunction.ValidateNumericCell(aNewValue, aOldValue, aBomProperty, lEditedBomItem, lEditedInfoField, lInfoCard))
							End Using

							If lTrackedParameterSpecification.ChangeSet.Count > 0 Then
								For Each changeItem In lTrackedParameterSpecification.ChangeSet
									If changeItem.Key = aBomProperty Then
										lResult.NumericValue = If(changeItem.Value Is Nothing, New Decimal?, Convert.ToDecimal(changeItem.Value))
										lResult.SetValue = True
									End If

									If changeItem.Key = "String" + aBomProperty Then
										lResult.StringValue = changeItem.Value
										lResult.SetValue = True
									End If
								Next
							End If
						ElseIf BomCellUtilities.IsNullableBoolProperty(aBomProperty) Then
							' Three-state mapping: Nothing becomes Undefined, the case-insensitive
							' name of True becomes True, and any other text becomes False.
							Dim lOldValue As NullableBool = If(aStringOldValue IsNot Nothing, If(aStringOldValue.ToLower = NullableBool.True.ToString.ToLower(), NullableBool.True, NullableBool.False), NullableBool.Undefined)
							Dim lNewValue As NullableBool = If(aStringNewValue IsNot Nothing, If(aStringNewValue.ToLower = NullableBool.True.ToString.ToLower(), NullableBool.True, NullableBool.False), NullableBool.Undefined)

							Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
								lResult = GetResult(aValidationFunction.ValidateBooleanCell(lNewValue, lOldValue, aBomProperty, lEditedBomItem, lEditedInfoField, lInfoCard))
							End Using

							If lTrackedParameterSpecification.ChangeSet.Count > 0 Then
								For Each changeItem In lTrackedParameterSpecification.ChangeSet
									If changeItem.Key = aBomProperty Then
										Dim lValue As NullableBool = NullableBool.Undefined
										Try
											lValue = CType(changeItem.Value, NullableBool)
										Catch ex As Exception
										End Try
										' Undefined and False both yield "false"; only True yields
										' "true".
										lResult.StringValue = If(lValue = NullableBool.True, NullableBool.True, NullableBool.False).ToString.ToLower()
										lResult.SetValue = True
									End If
								Next
							End If
						ElseIf BomCellUtilities.IsBoolProperty(aBomProperty) Then
							' Unlike the nullable path, Nothing maps to False here, so the
							' function only ever sees True or False.
							Dim lOldValue As NullableBool = If(aStringOldValue IsNot Nothing AndAlso aStringOldValue.ToLower = NullableBool.True.ToString.ToLower(), NullableBool.True, NullableBool.False)
							Dim lNewValue As NullableBool = If(aStringNewValue IsNot Nothing AndAlso aStringNewValue.ToLower = NullableBool.True.ToString.ToLower(), NullableBool.True, NullableBool.False)

							Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
								lResult = GetResult(aValidationFunction.ValidateBooleanCell(lNewValue, lOldValue, aBomProperty, lEditedBomItem, lEditedInfoField, lInfoCard))
							End Using

							If lTrackedParameterSpecification.ChangeSet.Count > 0 Then
								For Each changeItem In lTrackedParameterSpecification.ChangeSet
									If changeItem.Key = aBomProperty Then
										Dim lValue As Boolean = False
										Try
											' A value that cannot be converted leaves False, and
											' the result text is "true" or "false".
											lValue = CType(changeItem.Value, Boolean)
										Catch ex As Exception
										End Try
										lResult.StringValue = If(lValue = False, NullableBool.False, NullableBool.True).ToString.ToLower()
										lResult.SetValue = True
									End If
								Next
							End If
						Else
							'string cell
							Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
								' String path for every property that none of the checks above
								' classify.
								lResult = GetResult(aValidationFunction.ValidateStringCell(aStringNewValue, aStringOldValue, aBomProperty, lEditedBomItem, lEditedInfoField, lInfoCard))
							End Using

							If lTrackedParameterSpecification.ChangeSet.Count > 0 Then
								For Each changeItem In lTrackedParameterSpecification.ChangeSet
									If changeItem.Key = aBomProperty Then
										lResult.StringValue = changeItem.Value
										lResult.SetValue = True
									End If
								Next
							End If
						End If

						lInfoCard.DataLayerSyncronizationEnabled = True
						For Each lInfoField In lInfoCard.InfoFields
							lInfoField.DataLayerSyncronizationEnabled = True
						Next
					End If

				Catch ex As Exception
					Dim lMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", aValidationFunction.ShortDescription, GetType(IBillOfMaterialValidationFunction).Name)
					Log.Error(lMessage, ex)
					Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aValidationFunction.ShortDescription, GetType(IBillOfMaterialValidationFunction).Name))
				Finally
					Session.SaveChangesDisabled = False
				End Try

				Return lResult
			End If
			Return Nothing
		End Function

		Friend Function ValidateBomCell(aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aUniqueIdentifier As Decimal?, aBomProperty As String, aAttributeId As Decimal?, aTargetCustomFunction As String, aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, aNewValue As Decimal?, aOldValue As Decimal?, aStringNewValue As String, aStringOldValue As String) As InfoFieldValidationResult

			'prepare LFunction and Infocards
			Dim lInfoCard = GetInfoCard(aInfoCardId, aInfoCardNodeNumber, aParentDTO)
			Dim lInfoField = GetEditedField(aInfoFieldId, aInfoFieldNodeNumber, lInfoCard)
			Dim lValidationFunction = CustomFunctionResolver.GetCustomFunction(Of IBillOfMaterialValidationFunction)(aTargetCustomFunction)

			Return ValidateBomCell(aParentDTO, lInfoField, lInfoCard, lValidationFunction, aUniqueIdentifier, aBomProperty, aAttributeId, aNewValue, aOldValue, aStringNewValue, aStringOldValue)
		End Function

		''' <summary>
		''' Validates one field of the bill-of-material header rather than a row. Numeric
		''' properties, as classified by BomHeaderFieldUtilities, go to ValidateNumericHeaderField;
		''' all other properties go to ValidateStringHeaderField. The header is read from the
		''' matched field without a First call, so a missing header surfaces when tracking is
		''' enabled on it and is wrapped by the Catch.
		''' </summary>
		Friend Function ValidateBomField(aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, aInfoField As InfoFieldDTO, aInfoCard As InfoCardFullDTO, aValidationFunction As IBillOfMaterialValidationFunction, aBomProperty As String, aNewValue As Decimal?, aOldValue As Decimal?, aStringNewValue As String, aStringOldValue As String) As InfoFieldValidationResult

			Dim lCustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aParentDTO)
			Dim lEditedInfoField As IInfoField = Nothing
			Dim lEditedBomHeader As ISpecificationBomHeader = Nothing
			If Not aValidationFunction Is Nothing Then
				Session.SaveChangesDisabled = True

				Dim lInfoCard As IInfoCard
				Dim lResult As InfoFieldValidationResult
				Try
					lInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(aInfoCard, lCustomizationObject)

					lInfoCard.DataLayerSyncronizationEnabled = False
					For Each lInfoField In lInfoCard.InfoFields
						lInfoField.DataLayerSyncronizationEnabled = False
						If lInfoField.InfoFieldNodeNumber = aInfoField.InfoFieldNodeNumber Then
							lEditedInfoField = lInfoField
							lEditedBomHeader = lEditedInfoField.BillOfMaterial.BomHeader
						End If
					Next

					Dim lTrackedBomHeader As IHasChangeTracking = lEditedBomHeader
					lTrackedBomHeader.ChangeTrackingEnabled = True
					lTrackedBomHeader.DataLayerSyncronizationEnabled = False

					'value validation
					If BomHeaderFieldUtilities.IsNumericProperty(aBomProperty) Then
						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							If Not aNewValue.HasValue Then
								Dim ld As Decimal
								If Decimal.TryParse(aStringNewValue, ld) Then
									aNewValue = ld
								End If
							End If
							' Decimal text parsing happens just before this call, inside the timed
							' scope.
							lResult = GetResult(aValidationFunction.ValidateNumericHeaderField(aNewValue, aOldValue, aBomProperty, lEditedBomHeader, lEditedInfoField, lInfoCard))
						End Using

						' For a property named X, the key X fills NumericValue and the key StringX
						' fills StringValue, as in the cell checks.
						If lTrackedBomHeader.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedBomHeader.ChangeSet
								If changeItem.Key = aBomProperty Then
									lResult.NumericValue = If(changeItem.Value Is Nothing, New Decimal?, Convert.ToDecimal(changeItem.Value))
									lResult.SetValue = True
								End If

								If changeItem.Key = "String" + aBomProperty Then
									lResult.StringValue = changeItem.Value
									lResult.SetValue = True
								End If
							Next
						End If
					Else
						'string fields
						Using stopWatch = New CustomCodeStopwatchScope(Session, aValidationFunction) 'measure the time of the custom function
							lResult = GetResult(aValidationFunction.ValidateStringHeaderField(aStringNewValue, aStringOldValue, aBomProperty, lEditedBomHeader, lEditedInfoField, lInfoCard))
						End Using

						If lTrackedBomHeader.ChangeSet.Count > 0 Then
							For Each changeItem In lTrackedBomHeader.ChangeSet
								' Only the exact property name is mapped back on the string path.
								If changeItem.Key = aBomProperty Then
									lResult.StringValue = changeItem.Value
									lResult.SetValue = True
								End If
							Next
						End If
					End If

					lInfoCard.DataLayerSyncronizationEnabled = True
					For Each lInfoField In lInfoCard.InfoFields
						lInfoField.DataLayerSyncronizationEnabled = True
					Next

				Catch ex As Exception
					' The same interface name is logged as in ValidateBomCell, since both paths
					' use IBillOfMaterialValidationFunction.
					Dim lMessage = String.Format("Custom function invocation '{0}' of type '{1}' failed!", aValidationFunction.ShortDescription, GetType(IBillOfMaterialValidationFunction).Name)
					Log.Error(lMessage, ex)
					Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aValidationFunction.ShortDescription, GetType(IBillOfMaterialValidationFunction).Name))
				Finally
					Session.SaveChangesDisabled = False
				End Try

				Return lResult
			End If
			Return Nothing
		End Function

		''' <summary>
		''' The card and field DTOs are looked up by id and node number, and the function is
		''' resolved from aTargetCustomFunction before forwarding. There is no row identifier or
		''' attribute id, because the header is a single object.
		''' </summary>
		Friend Function ValidateBomField(aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?, aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aBomProperty As String, aTargetCustomFunction As String, aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards, aNewValue As Decimal?, aOldValue As Decimal?, aStringNewValue As String, aStringOldValue As String) As InfoFieldValidationResult
			'prepare LFunction and Infocards
			Dim lInfoCard = GetInfoCard(aInfoCardId, aInfoCardNodeNumber, aParentDTO)
			Dim lInfoField = GetEditedField(aInfoFieldId, aInfoFieldNodeNumber, lInfoCard)
			Dim lValidationFunction = CustomFunctionResolver.GetCustomFunction(Of IBillOfMaterialValidationFunction)(aTargetCustomFunction)

			Return ValidateBomField(aParentDTO, lInfoField, lInfoCard, lValidationFunction, aBomProperty, aNewValue, aOldValue, aStringNewValue, aStringOldValue)
		End Function

		''' <summary>
		''' Copies the five verdict fields into a new result, leaving the value fields at their
		''' defaults for the callers to fill from change sets. validationResult is dereferenced
		''' unchecked, so a Nothing argument throws NullReferenceException.
		''' </summary>
		Private Function GetResult(validationResult As ValidationResult) As InfoFieldValidationResult
			Dim lInfoFieldValidationResult = New InfoFieldValidationResult

			lInfoFieldValidationResult.Dialog = validationResult.Dialog
			lInfoFieldValidationResult.ShowNotification = validationResult.ShowNotification
			lInfoFieldValidationResult.Valid = validationResult.Valid
			lInfoFieldValidationResult.ValidationMessage = validationResult.ValidationMessage
			lInfoFieldValidationResult.ValueAfterValidation = validationResult.ValueAfterValidation

			Return lInfoFieldValidationResult
		End Function

		''' <summary>
		''' Both the field id and the node number must match. Empty arguments, or a field DTO with
		''' an empty ID or node number, throw InvalidOperationException on .Value. When no field
		''' matches, the translated "InfoFieldInfoCardNotFound" text is thrown as a
		''' BusinessException.
		''' </summary>
		Private Function GetEditedField(aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?, lInfoCardDto As InfoCardFullDTO) As InfoFieldDTO

			Dim lInfoFieldDto = lInfoCardDto.InfoFields.FirstOrDefault(Function(x) x.ID.Value = aInfoFieldId.Value AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber.Value)

			If lInfoFieldDto Is Nothing Then
				Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("InfoFieldInfoCardNotFound")))
			End If
			Return lInfoFieldDto
		End Function

		''' <summary>
		''' The card is matched on both ID and InfoCardNodeNumber, so the same id under a different
		''' node number does not match. When nothing matches, the translated "InfoCardNotFound"
		''' template is filled with the parent's TypeName and thrown as a BusinessException.
		''' </summary>
		Private Function GetInfoCard(aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aParentDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards) As InfoCardFullDTO

			Dim lInfoCardDTO = aParentDTO.InfoCards.FirstOrDefault(Function(x) x.ID.Value = aInfoCardId.Value AndAlso x.InfoCardNodeNumber.Value = aInfoCardNodeNumber.Value)

			If lInfoCardDTO Is Nothing Then
				Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("InfoCardNotFound"), aParentDTO.TypeName))
			End If
			Return lInfoCardDTO
		End Function
	End Class
End Namespace
