Imports System.ComponentModel
Imports System.Globalization
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Extensions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

	Partial Public Class SampleMethodCellOutputPropagation
		Inherits BusinessObject

#Region "Private Methods"

		''' <summary>
		''' Gets the unlocalized string value of a cell.
		''' </summary>
		''' <param name="aMethodCell">The method cell to check the string value for.</param>
		''' <param name="aMethodCellOutputStub">The method cell output stubs.</param>
		''' <returns>Returns the unlocalized string value of a cell.</returns>
		Private Function GetUnlocalizedStringValue(aMethodCell As MethodCellStub, aMethodCellOutputStub As MethodCellOutputStub) As String

			' Language id 1 is treated as the default language. Sessions already in it return the
			' stored text unchanged, so no lookup is made.
			If Session.LanguageId <> 1 Then

				' The default-language text is only used when the list's selected value is the
				' same value this output holds. Otherwise the output's own text is kept.
				If aMethodCell.ValueList IsNot Nothing AndAlso aMethodCell.ValueList.SelectedValue IsNot Nothing AndAlso aMethodCell.ValueList.SelectedValue.Value_S = aMethodCellOutputStub.ValueS AndAlso aMethodCell.ValueList.SelectedValue.LocalizedValues IsNot Nothing Then
					' Key 1 picks the default-language entry. If that entry is missing, the code
					' falls through to the stored text.
					Dim defaultLocalized As CustomKeyValuePair(Of Integer, String) = aMethodCell.ValueList.SelectedValue.LocalizedValues.FirstOrDefault(Function(x) x.Key = 1)
					If defaultLocalized IsNot Nothing Then
						Return defaultLocalized.Value
					End If
				End If
			End If
			Return aMethodCellOutputStub.ValueS
		End Function

		''' <summary>
		''' Checks if the cell has a value.
		''' </summary>
		''' <param name="aMethodCell">The cell to check if it has a value.</param>
		''' <returns>Returns a value indicating whether the cell has a value or not.</returns>
		Private Function OutputCellHasValue(aMethodCell As MethodCellOutputStub) As Boolean
			Dim tOutputValue = GetOutputCellValue(aMethodCell)
			' A numeric value counts as a value even when the text is empty. With no number, an
			' empty string counts as no value.
			If tOutputValue.Item1 IsNot Nothing Then
				Return True
			Else
				Return Not String.IsNullOrEmpty(tOutputValue.Item2)
			End If
		End Function

		''' <summary>
		''' Gets the value from the cell.
		''' </summary>
		''' <param name="aMethodCell">The cell to get the value from.</param>
		''' <returns>Returns the cell value.</returns>
		Private Function GetOutputCellValue(aMethodCell As MethodCellOutputStub) As Tuple(Of Nullable(Of Double), String)
			Dim tValueF As Double? = Nothing
			Dim tValueS As String = Nothing
			If aMethodCell.CellType = CellType.SingleCell Then
				Dim tDouble As Double
				' A single cell keeps its raw spreadsheet text in every case. The number is filled
				' only when that text parses as a Double in the current culture, so text like
				' "n/a" gives a Nothing number but a non-empty string.
				If Double.TryParse(aMethodCell.SpreasheetCellValue, tDouble) Then
					tValueF = tDouble
				End If
				tValueS = aMethodCell.SpreasheetCellValue
			Else
				' Group, matrix and other cell types already carry their number and text
				' separately, so no parsing is done.
				tValueF = aMethodCell.ValueF
				tValueS = aMethodCell.ValueS
			End If
			Return New Tuple(Of Double?, String)(tValueF, tValueS)
		End Function

		''' <summary>
		''' Gets the output value of a spreadsheet cell.
		''' </summary>
		''' <param name="aMethodCell">The method cell to get the output from.</param>
		''' <param name="aCEllId">The id of the output cell.</param>
		''' <returns>Returns the spreadsheet cell output value.</returns>
		Private Function GetSpreadSheetCellOutputValue(aMethodCell As MethodCellStub, aCEllId As String) As IValueType

			' The cell id is read through the string property getter, so the returned value is
			' whatever that property yields for the id.
			Dim tMethodCellGetter = New SpreadsheetCellGetter(aMethodCell)
			Dim tSpreadsheetCellProperty = tMethodCellGetter.GetStringProperty(aCEllId)
			Return tSpreadsheetCellProperty.GetValue()
		End Function


		''' <summary>
		''' Transforms and formats the result of a MethodCellOutputStub to match the unit and format of the report destination cell.
		''' </summary>
		''' <param name="aMethodCell">Outputstub to transform/format.</param>
		''' <param name="aSrcUnit">Unit of the ValueF.</param>
		''' <param name="aSrcFormat">Format of the ValueF</param>
		''' <param name="aDestUnit">Target Unit</param>
		''' <param name="aDestFormat">Target Format</param>
		Friend Function TransformResult(aMethodCell As MethodCellOutputStub, aSrcUnit As String, aSrcFormat As String, aDestUnit As String, aDestFormat As String) As FormattedValueDTO

			'ValueF to Result , unit to DestinationUnit, format to DestinationFormat
			Dim tSrcValueF As Nullable(Of Double)
			Dim tSrcValueS As String
			' This reads the value the same way OutputCellHasValue does, so a single cell is
			' transformed from its spreadsheet text.
			Dim tResults = GetOutputCellValue(aMethodCell)
			tSrcValueF = tResults.Item1
			tSrcValueS = tResults.Item2

			Return TransformResult(tSrcValueF, tSrcValueS, aSrcUnit, aSrcFormat, aDestUnit, aDestFormat)
		End Function

		''' <summary>
		''' Transforms and formats the result of a MethodCellOutputStub to match the unit and format of the report destination cell.
		''' </summary>
		''' <param name="aSrcValueF">Double value to transform/format.</param>
		''' <param name="aSrcValueS">String Value to transform/format.</param>
		''' <param name="aSrcUnit">Unit of the ValueF.</param>
		''' <param name="aSrcFormat">Format of the ValueF</param>
		''' <param name="aDestUnit">Target Unit</param>
		''' <param name="aDestFormat">Target Format</param>
		Friend Function TransformResult(aSrcValueF As Double?, aSrcValueS As String, aSrcUnit As String, aSrcFormat As String, aDestUnit As String, aDestFormat As String) As FormattedValueDTO

			Dim tResult = New FormattedValueDTO
			Dim tUnitChanged As Boolean = False


			If aSrcValueF IsNot Nothing Then
				' Conversion happens only when both units are non-blank and differ. String.Compare
				' is case-sensitive, so "mg" and "MG" count as different units and are passed to
				' the converter.
				If Not String.IsNullOrWhiteSpace(aDestUnit) AndAlso Not String.IsNullOrWhiteSpace(aSrcUnit) AndAlso String.Compare(aSrcUnit, aDestUnit) <> 0 Then
					Dim dResult As Double = UnitConverter.Convert(aSrcUnit, aSrcValueF.Value, aDestUnit)
					' Convert.ToDecimal throws OverflowException for NaN, infinity or results
					' outside the Decimal range.
					tResult.DecimalValue = Convert.ToDecimal(dResult)
					tUnitChanged = True
				Else
					tResult.DecimalValue = Convert.ToDecimal(aSrcValueF.Value)
				End If
			Else
				tResult.DecimalValue = Nothing
			End If

			' If no target format is given, the source format is used. Then only a unit change can
			' trigger reformatting.
			If String.IsNullOrEmpty(aDestFormat) Then
				aDestFormat = aSrcFormat
			End If
			' Reformatting is needed after a unit change because the stored text still shows the
			' old number. For example, 1500 g converted to 1.5 kg would otherwise keep the text
			' "1500".
			If tUnitChanged OrElse String.Compare(aSrcFormat, aDestFormat) <> 0 Then
				Dim tFormatResult = ValueFormatter.FormatResult(tResult.DecimalValue, aSrcValueS, aDestFormat)
				tResult.StringValue = tFormatResult.StringValue
			Else
				' With the same unit and format, the source text is returned untouched. This keeps
				' its original rounding and any non-numeric text.
				tResult.StringValue = aSrcValueS
			End If

			Return tResult
		End Function

		''' <summary>
		''' Translates some method cell properties which contain a boundry with their respective values.
		''' </summary>
		''' <param name="aMethodCellStub">The method cell stub to translate.</param>
		Private Sub TranslateSpecialCharacters(aMethodCellStub As MethodCellOutputStub)

			' A save target of -1 or -2 is replaced by the cell's own parameter group, parameter
			' or method. The node is copied with it so the id and node stay a matching pair.
			If aMethodCellStub.SaveParameterGroup = -1 OrElse aMethodCellStub.SaveParameterGroup = -2 Then
				aMethodCellStub.SaveParameterGroup = aMethodCellStub.ParameterGroup
				aMethodCellStub.SaveParameterGroupNode = aMethodCellStub.ParameterGroupNode
			End If

			If aMethodCellStub.SaveParameter = -1 OrElse aMethodCellStub.SaveParameter = -2 Then
				aMethodCellStub.SaveParameter = aMethodCellStub.Parameter
				aMethodCellStub.SaveParameterNode = aMethodCellStub.ParameterNode
			End If

			If aMethodCellStub.SaveMethod = -1 OrElse aMethodCellStub.SaveMethod = -2 Then
				aMethodCellStub.SaveMethod = aMethodCellStub.Method
				aMethodCellStub.SaveMethodNode = aMethodCellStub.MethodNode
			End If
		End Sub

		''' <summary>
		''' Updates the method cell property which correspondes to the given SaveId with the given values and format.
		''' </summary>
		''' <param name="aMethodStub">The method stub to update the value for.</param>
		''' <param name="aSaveId">Save operation to save.</param>
		''' <param name="aStringValue">Current string value for this propery.</param>
		''' <param name="aFloatValue">Current float value for this propery.</param>
		Private Sub UpdateMethodProperty(aMethodStub As MethodStub, aSaveId As String, aStringValue As String, aFloatValue As Double?)

			' Enum.Parse throws ArgumentException for a name that is not a SaveId member, and the
			' match is case-sensitive.
			Dim tSaveId As SaveId = [Enum].Parse(GetType(SaveId), aSaveId)

			Select Case tSaveId
				Case SaveId.Unit
					aMethodStub.Unit = aStringValue
				Case SaveId.ExecutionStartDate
					Dim tExecutionStartDateValue As DateTimeOffset
					' Text that does not parse leaves the existing property value unchanged.
					' Return only ends this one update.
					If Not DateTimeOffset.TryParse(aStringValue, tExecutionStartDateValue) Then
						Return
					End If
					aMethodStub.ExecutionStartDate = tExecutionStartDateValue
				Case SaveId.ExecutionEndDate
					Dim tExecutionEndDateValue As DateTimeOffset
					If Not DateTimeOffset.TryParse(aStringValue, tExecutionEndDateValue) Then
						Return
					End If
					aMethodStub.ExecutionEndDate = tExecutionEndDateValue
				Case SaveId.Executor
					Dim tExecutor As Decimal
					If Not Decimal.TryParse(aStringValue, tExecutor) Then
						Return
					End If
					aMethodStub.Executor = tExecutor
				Case SaveId.RealCost
					aMethodStub.RealCost = aStringValue
				Case SaveId.RealTime
					aMethodStub.RealTime = aStringValue
				Case SaveId.Accuracy
					aMethodStub.Accuracy = aFloatValue
				Case SaveId.Delay
					' Nothing stays Nothing rather than becoming 0.
					aMethodStub.Delay = If(aFloatValue Is Nothing, CType(Nothing, Decimal?), Convert.ToDecimal(aFloatValue, CultureInfo.InvariantCulture))
				Case SaveId.DelayUnit
					' The delay unit is matched by the exact, case-sensitive text of its
					' Description attribute. If no member matches, DelayUnit is left unchanged.
					Dim tDelayUnits = GetType(DelayUnit).GetFields()
					For Each tDelayUnit In tDelayUnits
						' The enum's instance value field has no DescriptionAttribute, so only the
						' static members can match. That keeps GetValue(Nothing) valid.
						Dim tAttribute As DescriptionAttribute = TryCast(Global.System.Attribute.GetCustomAttribute(tDelayUnit, GetType(DescriptionAttribute)), DescriptionAttribute)
						If tAttribute IsNot Nothing AndAlso tAttribute.Description = aStringValue Then
							aMethodStub.DelayUnit = DirectCast(tDelayUnit.GetValue(Nothing), DelayUnit)
							Exit For
						End If
					Next
				Case SaveId.Description
					aMethodStub.Description = aStringValue
				Case SaveId.Format
					aMethodStub.Format = aStringValue
				Case SaveId.MethodClass
					aMethodStub.MethodClass = aStringValue
				Case SaveId.MethodDefinitionVersion
					Dim tMethodDefinitionVersion As Decimal
					If Not Decimal.TryParse(aStringValue, tMethodDefinitionVersion) Then
						Return
					End If
					aMethodStub.MethodDefinitionVersion = tMethodDefinitionVersion
				Case SaveId.PlannedEquipment
					Dim tPlannedEquipment As Decimal
					If Not Decimal.TryParse(aStringValue, tPlannedEquipment) Then
						Return
					End If
					aMethodStub.PlannedEquipment = tPlannedEquipment
				Case SaveId.PlannedEquipmentVersion
					Dim tPlannedEquipmentDefinitionVersion As Decimal
					If Not Decimal.TryParse(aStringValue, tPlannedEquipmentDefinitionVersion) Then
						Return
					End If
					aMethodStub.PlannedEquipmentVersion = tPlannedEquipmentDefinitionVersion
				Case SaveId.PlannedExecutor
					Dim tPlannedExcutor As Decimal
					If Not Decimal.TryParse(aStringValue, tPlannedExcutor) Then
						Return
					End If
					aMethodStub.PlannedExecutor = tPlannedExcutor
				Case SaveId.PlausHigh
					aMethodStub.PlausHigh = aFloatValue
				Case SaveId.PlausLow
					aMethodStub.PlausLow = aFloatValue
				Case SaveId.Sop
					aMethodStub.Sop = aStringValue
				Case SaveId.SopVersion
					Dim tSopVersion As Decimal
					If Not Decimal.TryParse(aStringValue, tSopVersion) Then
						Return
					End If
					aMethodStub.SopVersion = tSopVersion
				' SaveId members without a case here are ignored without error.
				Case Else

			End Select
		End Sub

		''' <summary>
		''' Updates the SaveOutput
		''' </summary>
		''' <param name="aMethodCellOutput">MethodCellOutputStub to save.</param>
		Private Sub UpdateSaveOutput(aMethodCellOutput As MethodCellOutputStub)

			' Single cells and plain cells update an output row that already exists, found by its
			' key. Group and matrix cells always add a new list row instead.
			If aMethodCellOutput.CellType = CellType.SingleCell Then

				Dim tOutput = Session.Context.RndvScMeCellSpreadSheetCellOutput.FindFast(Session.Context, aMethodCellOutput.SampleId, aMethodCellOutput.ParameterGroup, aMethodCellOutput.ParameterGroupNode, aMethodCellOutput.Parameter, aMethodCellOutput.ParameterNode, aMethodCellOutput.Method, aMethodCellOutput.MethodNode, aMethodCellOutput.SpreadSheetId, aMethodCellOutput.SpreadsheetWorksheetId, aMethodCellOutput.SpreadSheetOutputRow, aMethodCellOutput.SpreadSheetOutputColumn)
				MapSpreadsheetOutput(aMethodCellOutput, tOutput)
			ElseIf aMethodCellOutput.CellType = CellType.Group OrElse aMethodCellOutput.CellType = CellType.Matrix Then

				' No lookup is made here, so each call adds another row for the same cell.
				Dim tOutput As New RndvScMeCellListOutput
				'Defaults
				tOutput.SC = aMethodCellOutput.SampleId
				tOutput.PG = aMethodCellOutput.ParameterGroup
				tOutput.PGNODE = aMethodCellOutput.ParameterGroupNode
				tOutput.PA = aMethodCellOutput.Parameter
				tOutput.PANODE = aMethodCellOutput.ParameterNode
				tOutput.ME = aMethodCellOutput.Method
				tOutput.MENODE = aMethodCellOutput.MethodNode
				' A missing reanalysis is stored as zero.
				tOutput.REANALYSIS = If(aMethodCellOutput.Reanalysis.HasValue, aMethodCellOutput.Reanalysis.Value, Decimal.Zero)
				tOutput.CELL = aMethodCellOutput.Cell
				tOutput.INDEX_Y = aMethodCellOutput.IndexY
				tOutput.SAVE_TP = aMethodCellOutput.SaveType
				'NewValues
				tOutput.SAVE_PG = aMethodCellOutput.SaveParameterGroup
				tOutput.SAVE_PGNODE = aMethodCellOutput.SaveParameterGroupNode
				tOutput.SAVE_PP_VERSION = aMethodCellOutput.SaveParameterProfileVersion
				tOutput.SAVE_PA = aMethodCellOutput.SaveParameter
				tOutput.SAVE_PANODE = aMethodCellOutput.SaveParameterNode
				tOutput.SAVE_PR_VERSION = aMethodCellOutput.SaveParameterDefinitionVersion
				tOutput.SAVE_ME = aMethodCellOutput.SaveMethod
				tOutput.SAVE_MENODE = aMethodCellOutput.SaveMethodNode
				tOutput.SAVE_MT_VERSION = aMethodCellOutput.SaveMethodDefinitionVersion
				tOutput.SAVE_EQ = aMethodCellOutput.SaveEquipment
				tOutput.SAVE_EQ_VERSION = aMethodCellOutput.SaveEquipmentVersion
				tOutput.SAVE_ID = aMethodCellOutput.SaveId
				tOutput.SAVE_IDNODE = aMethodCellOutput.SaveIdNode
				tOutput.SAVE_REANALYSIS = aMethodCellOutput.SaveReanalysis
				tOutput.CREATE_NEW = aMethodCellOutput.CreateNew
				Session.Context.RndvScMeCellListOutput.AddFast(Session.Context, tOutput)
			Else
				' The sample, parameter group, parameter, method and cell columns are only used to
				' find the row. Only the save target columns are overwritten.
				Dim tOutput As RndvScMeCellOutput = Session.Context.RndvScMeCellOutput.FindFast(Session.Context, aMethodCellOutput.SampleId, aMethodCellOutput.ParameterGroup, aMethodCellOutput.ParameterGroupNode, aMethodCellOutput.Parameter, aMethodCellOutput.ParameterNode, aMethodCellOutput.Method, aMethodCellOutput.MethodNode, aMethodCellOutput.Cell)

				tOutput.SAVE_PG = aMethodCellOutput.SaveParameterGroup
				tOutput.SAVE_PGNODE = aMethodCellOutput.SaveParameterGroupNode
				tOutput.SAVE_PP_VERSION = aMethodCellOutput.SaveParameterProfileVersion
				tOutput.SAVE_PA = aMethodCellOutput.SaveParameter
				tOutput.SAVE_PANODE = aMethodCellOutput.SaveParameterNode
				tOutput.SAVE_PR_VERSION = aMethodCellOutput.SaveParameterDefinitionVersion

				tOutput.SAVE_ME = aMethodCellOutput.SaveMethod
				tOutput.SAVE_MENODE = aMethodCellOutput.SaveMethodNode
				tOutput.SAVE_MT_VERSION = aMethodCellOutput.SaveMethodDefinitionVersion
				tOutput.SAVE_TP = aMethodCellOutput.SaveType
				tOutput.SAVE_ID = aMethodCellOutput.SaveId
				tOutput.SAVE_IDNODE = aMethodCellOutput.SaveIdNode
				tOutput.SAVE_REANALYSIS = aMethodCellOutput.SaveReanalysis
			End If
		End Sub


#End Region

	End Class
End Namespace
