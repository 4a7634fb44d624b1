' Optimizes the quantities of a formulation's direct child materials with an external nonlinear
' solver, and can also load default solver settings through a registered custom function.
' OptimizeWithNonLinearSolver turns child min/max quantities into solver variables and the root's
' parameter, calculated-parameter and price limits into constraints. It stores these in the
' QuantityData, ConstraintData and RequestFull properties before calling the solver. For each
' trial point, the solver calls back into SolverEvaluator, which writes the trial quantities into
' the same material tree, recalculates it, and reports constraint and objective values. Constraint
' keys are built from the Pa_, CalcPa_ and Pc_ patterns, so the builder and the evaluator must
' format them identically.
Imports LorriVio.SolverWrapper.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Configuration
Imports RnD.Common.Configuration.Sections
Imports RnD.Common.Configuration.Sections.Solver
Imports RnD.Common.CustomFunctions
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.CustomFunctionTypes
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.FormulaWorkbench.EF.Factory
Imports LorriVio.SolverWrapper.Common.Enums
Imports LorriVio.SolverWrapper.Common.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.FormulaEvaluator.NCalc.Helper

Namespace Formulation
	Public Class FormulationSolver
		Inherits FWBBusinessObject
		Implements IFormulationSolver

#Region "Fields"

	    ''' <summary>
	    ''' Read once per instance. SolverConfigurations returns Nothing when the section, its
	    ''' Solver element or its configuration collection is missing.
	    ''' </summary>
	    Private mRnDConfiguration As RnDSuiteConfigSection = RnDSuiteConfiguration.ReadConfiguration()
		Private mFormulationMaterials As IFormulationMaterials
		''' <summary>
		''' Name of the solver configuration whose parameters are passed to every optimization run.
		''' </summary>
		Const mDefaultSolverConfigName As String = "default"
		Const mQuantity As String = "Quantity"
		''' <summary>
		''' Key formats for the constraint dictionary. For example, parameter 12 gives "Pa_12", and
		''' price type 3 at plant 7 gives "Pc_3_7". GetProblemConstraintsData, SolverEvaluator and
		''' GetFixedCalculatedValues must all produce the same strings.
		''' </summary>
		Const mPaIDPattern As String = "Pa_{0}"
		Const mCalcPaIDPattern As String = "CalcPa_{0}"
		Const mPcIDPattern As String = "Pc_{0}_{1}"
		Private mSolver As IRDnLSolver

		Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(FormulationMaterials))
#End Region

		''' <summary>
		''' Fails at construction when no solver is supplied, so every later use of mSolver can
		''' assume it is set.
		''' </summary>
		Public Sub New(aSession As ISession(Of RnDConnection), aSolver As IRDnLSolver)
			MyBase.New(aSession)
			If aSolver Is Nothing Then Throw New BusinessException(GetTranslatedException("SolverNotInstalled"))
			mSolver = aSolver
		End Sub

#Region "Properties"

		''' <summary>
		''' These hold the data of the current optimization run. SolverEvaluator has no parameters
		''' for them, so they must be set before mSolver.Solve is called, and an instance should run
		''' only one optimization at a time.
		''' </summary>
		Private Property QuantityData As QuantityConstraintsDataDTO
		Private Property ConstraintData As ProblemConstraintsDataDTO
		Private Property RequestFull As RequestFullDTO

		Private ReadOnly Property FormulationMaterials As IFormulationMaterials
			Get
				' Created on first use and then reused for every evaluator callback.
				If mFormulationMaterials Is Nothing Then mFormulationMaterials = New FormulationMaterials(Session)
				Return mFormulationMaterials
			End Get
		End Property

		Private ReadOnly Property SolverConfigurations As SolverConfigurationCollection
			Get
				If mRnDConfiguration IsNot Nothing AndAlso mRnDConfiguration.Solver IsNot Nothing AndAlso mRnDConfiguration.Solver.SolverConfigurations IsNot Nothing Then Return mRnDConfiguration.Solver.SolverConfigurations
				Return Nothing
			End Get
		End Property

#End Region

#Region "Custom Code Function"

		''' <summary>
		''' Resolves the custom function by its description name and converts the request to and
		''' from the customization object model around the call. A missing function throws before
		''' the Try block, so that message is not wrapped. Any failure inside the call is logged
		''' with the original exception and rethrown as a translated BusinessException without its
		''' details.
		''' </summary>
		Public Function LoadDefaulSolverSettings(aRequest As RequestFullDTO) As RequestFullDTO _
			Implements IFormulationSolver.LoadDefaulSolverSettings
			Dim FunctionName As String = CustomFunctionType.FwbLoadDefaultSolverSettingsHandler.GetDescription
			Dim LoadDefaultSolverSettingsCustomFunction As IFwbLoadDefaultSolverSettingsHandler = Session.CustomFunctionResolver.GetCustomFunction(Of IFwbLoadDefaultSolverSettingsHandler)(FunctionName)
			If LoadDefaultSolverSettingsCustomFunction Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("NoSolverCustomFunction"), FunctionName))

			Dim req As IRequest
			Try
				Using New CustomCodeStopwatchScope(Me.Session, LoadDefaultSolverSettingsCustomFunction)
					req = LoadDefaultSolverSettingsCustomFunction.LoadDefaultSolverSettings(Me.Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aRequest))
				End Using
				Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of RequestFullDTO)(req)
			Catch ex As Exception
				Dim msg As String = String.Format("Custom function invocation '{0}' of type '{1}' failed!", FunctionName, GetType(IFwbLoadDefaultSolverSettingsHandler).Name)
				Log.Error(msg, ex)
				Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), FunctionName, GetType(IFwbLoadDefaultSolverSettingsHandler).Name))
			End Try
		End Function

#End Region

#Region "Optimization"

		Public Function OptimizeWithNonLinearSolver(aRequest As RequestFullDTO) As FormulationOptimizationResultDTO _
			Implements IFormulationSolver.OptimizeWithNonLinearSolver

			' A request without a formulation material cannot be optimized.
			Dim FormulationMaterial As FormulationMaterialDTO = aRequest.FormulaWorkbench?.FormulationMaterial
			If FormulationMaterial Is Nothing Then Throw New BusinessException(GetTranslatedException("FormulationSolverWithBadRequest"))

			' Only the direct children become variables, and this call already writes the fixed
			' quantity into any child whose min equals its max.
			Dim QuantityData As QuantityConstraintsDataDTO = GetQuantityConstraintsData(FormulationMaterial.Children)
			Dim ConstraintData As ProblemConstraintsDataDTO = GetProblemConstraintsData(FormulationMaterial)

			' The calculator must be attached to every node before GetFixedCalculatedValues runs
			' calculations on the tree.
			SetQuantityCalculatorRecursively(FormulationMaterial)
			QuantityData.FixedCalculatedValues = GetFixedCalculatedValues(aRequest, QuantityData.FixedMaterialIds)

			' Stored on the instance because the solver calls SolverEvaluator with only the
			' variable values.
			Me.QuantityData = QuantityData
			Me.ConstraintData = ConstraintData
			Me.RequestFull = aRequest

			Dim ProblemData As New LorriVioSolverProblemData With {
				.VariableCount = Me.QuantityData.VariableCount,
				.VariableLowerBounds = Me.QuantityData.MinConstraints,
				.VariableUpperBounds = Me.QuantityData.MaxConstraints,
				.ConstraintCount = Me.ConstraintData.ConstraintCount,
				.ConstraintLowerBounds = Me.ConstraintData.MinConstraints,
				.ConstraintUpperBounds = Me.ConstraintData.MaxConstraints,
				.SolverParameters = GetSolverConfigurationParameters(mDefaultSolverConfigName)
			}
			' ObjectiveType was lower-cased when it was read. If no entity carries an objective,
			' or the text is neither value, Objective keeps its default.
			If "minimize".Equals(Me.ConstraintData.ObjectiveType) Then
				ProblemData.Objective = LorriVioSolverObjective.Minimize
			ElseIf "maximize".Equals(Me.ConstraintData.ObjectiveType) Then
				ProblemData.Objective = LorriVioSolverObjective.Maximize
			End If

			Dim SolverResult As LorriVioSolverResult
			Try
				' The solver invokes SolverEvaluator once per trial point. A missing solver
				' assembly surfaces as FileNotFoundException and is reported as a translated
				' business error.
				SolverResult = mSolver.Solve(ProblemData, AddressOf SolverEvaluator)
			Catch ex As IO.FileNotFoundException
				Throw New BusinessException(GetTranslatedException("MissingSolverDlls"))
			End Try

			' A failed status is turned into an exception that carries the solver's own message.
			If SolverResult.Status = LorriVioSolverStatus.Failed Then Throw New BusinessException(String.Format(GetTranslatedException("SolverOptimizationFailed"), SolverResult.Exception.Message))

			Dim OptimizationResult As New FormulationOptimizationResultDTO With {
				.Status = SolverResult.Status,
				.OptimizationStatus = SolverResult.OptimizationStatus
			}
			' Only on success are the final variable values written back and the request attached.
			' On other statuses the tree still holds the quantities from the last evaluator call,
			' but the request is not returned.
			If SolverResult.Status = LorriVioSolverStatus.Succeeded Then
				SetQuantityValues(FormulationMaterial, QuantityData.MaterialToVariableDictionary, SolverResult.Result)
				OptimizationResult.Request = aRequest
			End If

			Return OptimizationResult
		End Function

		''' <summary>
		''' Depth-first walk that hands the same calculator to every node. A Nothing node ends that
		''' branch.
		''' </summary>
		Private Sub SetQuantityCalculatorRecursively(aFormulationMaterial As FormulationMaterialDTO)
			If aFormulationMaterial IsNot Nothing Then
				aFormulationMaterial.SetQuantityCalculator(QuantityCalculator)

				For Each FormulationMaterial As FormulationMaterialDTO In aFormulationMaterial.Children
					SetQuantityCalculatorRecursively(FormulationMaterial)
				Next
			End If
		End Sub

#Region "Solver Evaluator"

		''' <summary>
		''' Computes the constraint and objective values for one trial point by mutating the shared
		''' request tree, so results depend on the previous steps of the same run.
		''' </summary>
		Private Function SolverEvaluator(aVariableValues As Double()) As LorriVioSolverEvaluatorResult
			Dim FormulationMaterial As FormulationMaterialDTO = RequestFull.FormulaWorkbench.FormulationMaterial
			SetQuantityValues(FormulationMaterial, QuantityData.MaterialToVariableDictionary, aVariableValues)

			' Recomputes rolled-up quantities, parameters and prices from the new child quantities
			' before anything is read from them.
			ExecuteSimpleCalculations(FormulationMaterial)

			Dim FwbCalculationResultDTOList As List(Of FwbCalculationResultDTO) = FormulationMaterials.ComputeCalculatedParameters(RequestFull)

			Dim Response As New LorriVioSolverEvaluatorResult
			' One slot per constraint built in GetProblemConstraintsData. Slots that no loop below
			' fills stay 0.
			Response.ConstraintValues = New Double(ConstraintData.ConstraintCount - 1) {}

			Dim MaterialToVariableDictionary = Me.QuantityData.MaterialToVariableDictionary
			Dim ColumnToConstraintDictionary As Dictionary(Of String, Integer) = ConstraintData.ColumnToConstraintDictionary
			Dim OtherFixedValues As Dictionary(Of String, Double) = QuantityData.FixedCalculatedValues

			' Slot 0 is always the root quantity. Its lower and upper bounds were both set to the
			' starting rolled-up quantity, so the solver must keep the total unchanged.
			Response.ConstraintValues(ColumnToConstraintDictionary(mQuantity)) = FormulationMaterial.RolledupQuantity
			For Each FormulationParameter As FormulationParameterDTO In FormulationMaterial.Parameters
				Dim ParameterID = String.Format(mPaIDPattern, FormulationParameter.ParameterID)
				If ColumnToConstraintDictionary.ContainsKey(ParameterID) Then
					Response.ConstraintValues(ColumnToConstraintDictionary(ParameterID)) = FormulationParameter.RolledupQuantity.GetValueOrDefault
				End If
			Next

			' Calculated parameters are summed over variable materials only. The share from fixed
			' materials is constant, so it was computed once and is added from OtherFixedValues
			' below. For example, variable contributions of 2.0 and 3.5 plus a fixed 1.0 give 6.5
			' for one CalcPa key.
			For Each FwbCalculationResultDTO As FwbCalculationResultDTO In FwbCalculationResultDTOList
				'MaterialUniqueID is a alternative key. Hence, if the material got deleted, but the key no longer exists in the MaterialVariableDictionary.
				If MaterialToVariableDictionary.ContainsKey(FwbCalculationResultDTO.MaterialUniqueID) AndAlso FwbCalculationResultDTO.Quantity.HasValue Then
					Dim CalculatedParameterID = String.Format(mCalcPaIDPattern, FwbCalculationResultDTO.ParameterID)
					If ColumnToConstraintDictionary.ContainsKey(CalculatedParameterID) Then
						Response.ConstraintValues(ColumnToConstraintDictionary(CalculatedParameterID)) += FwbCalculationResultDTO.Quantity.Value
					End If
				End If
			Next

			For Each OtherFixedValue In OtherFixedValues
				If ColumnToConstraintDictionary.ContainsKey(OtherFixedValue.Key) Then
					Response.ConstraintValues(ColumnToConstraintDictionary(OtherFixedValue.Key)) += OtherFixedValue.Value
				End If
			Next

			' Prices are matched on both price type and plant, mirroring the Pc_ key built for the
			' constraint.
			For Each FormulationPrice As FormulationPriceDTO In FormulationMaterial.Prices
				Dim FormulationPaID = String.Format(mPcIDPattern, FormulationPrice.PriceType, FormulationPrice.PlantLO)
				If ColumnToConstraintDictionary.ContainsKey(FormulationPaID) Then
					Response.ConstraintValues(ColumnToConstraintDictionary(FormulationPaID)) = FormulationPrice.RolledupPrice.GetValueOrDefault
				End If
			Next

			Response.ObjectiveValue = 0
			Dim ObjectiveIDPartOne As Decimal = ConstraintData.ObjectiveIDPartOne
			Dim ObjectiveIDPartTwo As Decimal = ConstraintData.ObjectiveIDPartTwo
			' The objective is read the same way as the constraint of the chosen entity. When
			' several parameters or prices share the objective ID, the last match wins. When no
			' entity was marked, ObjectiveEntityType is Nothing and the value falls through to 0.
			Select Case ConstraintData.ObjectiveEntityType
				Case "Parameter"
					For Each FormulationParameter As FormulationParameterDTO In FormulationMaterial.Parameters
						If FormulationParameter.ParameterID = ObjectiveIDPartOne Then
							Response.ObjectiveValue = FormulationParameter.RolledupQuantity.GetValueOrDefault
						End If
					Next
				Case "CalculatedParameter"
					For Each FwbCalculationResultDTO As FwbCalculationResultDTO In FwbCalculationResultDTOList
						If _
							MaterialToVariableDictionary.ContainsKey(FwbCalculationResultDTO.MaterialUniqueID) AndAlso
							FwbCalculationResultDTO.ParameterID = ObjectiveIDPartOne Then
							Response.ObjectiveValue += If(FwbCalculationResultDTO.Quantity.HasValue, FwbCalculationResultDTO.Quantity.Value, 0)
						End If
					Next
					Dim CalculatedParameterID = String.Format(mCalcPaIDPattern, ObjectiveIDPartOne)
					If OtherFixedValues.ContainsKey(CalculatedParameterID) Then
						Response.ObjectiveValue += OtherFixedValues(CalculatedParameterID)
					End If
				Case "Price"
					For Each FormulationPrice As FormulationPriceDTO In FormulationMaterial.Prices
						If FormulationPrice.PriceType = ObjectiveIDPartOne AndAlso FormulationPrice.PlantLO = ObjectiveIDPartTwo Then
							Response.ObjectiveValue = FormulationPrice.RolledupPrice.GetValueOrDefault
						End If
					Next
				Case Else
					Response.ObjectiveValue = 0
			End Select

			Return Response
		End Function

#End Region

		''' <summary>
		''' A missing min becomes 0 and a missing max becomes +infinity. A child whose min equals
		''' its max is fixed at that quantity and gets no variable. For example, children A (0..10),
		''' B (5..5) and C (no bounds) give A variable 0, C variable 1 with bounds 0..+infinity, B
		''' fixed at 5, and VariableCount 2.
		''' </summary>
		Private Function GetQuantityConstraintsData(aMaterials As List(Of FormulationMaterialDTO)) As QuantityConstraintsDataDTO
			Dim lowerBounds As New List(Of Double)
			Dim upperBounds As New List(Of Double)
			Dim MaterialToVariablemapping As New Dictionary(Of Decimal, Integer)
            Dim FixedMaterials As New List(Of Decimal)
			Dim index As Integer = 0

			For Each aMaterial As FormulationMaterialDTO In aMaterials
				Dim minValue As Double = If(aMaterial.MinQuantityForSolver.HasValue, aMaterial.MinQuantityForSolver.Value, 0)
				Dim maxValue As Double = If(aMaterial.MaxQuantityForSolver.HasValue, aMaterial.MaxQuantityForSolver.Value, Double.PositiveInfinity)
				If minValue.Equals(maxValue) Then
					aMaterial.Quantity = minValue
					FixedMaterials.Add(aMaterial.MaterialUniqueID)
					Continue For
				End If
				'Map Material To Variables for Quantity
				MaterialToVariablemapping.Add(aMaterial.MaterialUniqueID, index)
				lowerBounds.Add(minValue)
				upperBounds.Add(maxValue)
				index += 1
			Next

			Dim QuantityConstraintsData As New QuantityConstraintsDataDTO With {
				.MinConstraints = lowerBounds.ToArray,
				.MaxConstraints = upperBounds.ToArray,
				.VariableCount = index,
				.MaterialToVariableDictionary = MaterialToVariablemapping,
				.FixedMaterialIds = FixedMaterials}
			Return QuantityConstraintsData
		End Function

		''' <summary>
		''' Builds the constraint list in a fixed order: root quantity, then bounded parameters,
		''' then calculated parameters, then prices. Each key maps to its position in the bound
		''' arrays.
		''' </summary>
		Private Function GetProblemConstraintsData(aRootMaterial As FormulationMaterialDTO) As ProblemConstraintsDataDTO
			Dim ConstraintIndex As Integer = 0
			Dim LowerBounds As New List(Of Double)
			Dim UpperBounds As New List(Of Double)
			Dim ColumnToConstraintDictionary As New Dictionary(Of String, Integer)
			Dim ObjectiveType As String = Nothing
			Dim ObjectiveEntityType As String = Nothing
			Dim ObjectiveIDPartOne As Decimal
			Dim ObjectiveIDPartTwo As Decimal

			ColumnToConstraintDictionary.Add(mQuantity, ConstraintIndex)
			' Uses the root's rolled-up quantity as it stands in the request, since this runs
			' before any recalculation.
			LowerBounds.Add(aRootMaterial.RolledupQuantity)
			UpperBounds.Add(aRootMaterial.RolledupQuantity)
			ConstraintIndex += 1

			' Entities without bounds get no constraint but can still be the objective. If several
			' entities carry a SolverObjective, later ones overwrite earlier ones, so prices win
			' over calculated parameters, which win over parameters.
			For Each Parameter As FormulationParameterDTO In aRootMaterial.Parameters
                'If the value doesn't have any lower or upper bound, skip adding into the constraint dictionary.
                If Parameter.MinTotalForSolver.HasValue OrElse Parameter.MaxTotalForSolver.HasValue Then
                    Dim ParameterID As String = String.Format(mPaIDPattern, Parameter.ParameterID.ToString)
                    ColumnToConstraintDictionary.Add(ParameterID, ConstraintIndex)
                    ' A one-sided bound is completed with the matching infinity, so only the given
                    ' side constrains the solver.
                    LowerBounds.Add(If(Parameter.MinTotalForSolver, Double.NegativeInfinity))
                    UpperBounds.Add(If(Parameter.MaxTotalForSolver, Double.PositiveInfinity))
                    ConstraintIndex += 1
                End If

				If Not String.IsNullOrEmpty(Parameter.SolverObjective) Then
					ObjectiveType = Parameter.SolverObjective.ToLower
					ObjectiveEntityType = "Parameter"
					ObjectiveIDPartOne = Parameter.ParameterID
				End If
			Next

			For Each CalculatedParameter As FormulationCalculatedParameterDTO In aRootMaterial.CalculatedParameters
                'If the value doesn't have any lower or upper bound, skip adding into the constraint dictionary.
                If CalculatedParameter.MinTotalForSolver.HasValue OrElse CalculatedParameter.MaxTotalForSolver.HasValue Then
                    Dim ParameterID As String = String.Format(mCalcPaIDPattern, CalculatedParameter.ParameterID.ToString)
                    ColumnToConstraintDictionary.Add(ParameterID, ConstraintIndex)
                    LowerBounds.Add(If(CalculatedParameter.MinTotalForSolver, Double.NegativeInfinity))
                    UpperBounds.Add(If(CalculatedParameter.MaxTotalForSolver, Double.PositiveInfinity))
                    ConstraintIndex += 1
                End If

				If Not String.IsNullOrEmpty(CalculatedParameter.SolverObjective) Then
					ObjectiveType = CalculatedParameter.SolverObjective.ToLower
					ObjectiveEntityType = "CalculatedParameter"
					ObjectiveIDPartOne = CalculatedParameter.ParameterID
				End If
			Next

			For Each ExtendedItem As FormulationPriceDTO In aRootMaterial.Prices
                'If the value doesn't have any lower or upper bound, skip adding into the constraint dictionary.
                If ExtendedItem.MinTotalForSolver.HasValue OrElse ExtendedItem.MaxTotalForSolver.HasValue Then
                    Dim ParameterID As String = String.Format(mPcIDPattern, ExtendedItem.PriceType.ToString, ExtendedItem.PlantLO.ToString)
                    ColumnToConstraintDictionary.Add(ParameterID, ConstraintIndex)
                    LowerBounds.Add(If(ExtendedItem.MinTotalForSolver, Double.NegativeInfinity))
                    UpperBounds.Add(If(ExtendedItem.MaxTotalForSolver, Double.PositiveInfinity))
                    ConstraintIndex += 1
                End If

				If Not String.IsNullOrEmpty(ExtendedItem.SolverObjective) Then
					ObjectiveType = ExtendedItem.SolverObjective.ToLower
					ObjectiveEntityType = "Price"
					ObjectiveIDPartOne = ExtendedItem.PriceType
					ObjectiveIDPartTwo = ExtendedItem.PlantLO
				End If
			Next

			Dim ProblemConstraintsData As New ProblemConstraintsDataDTO() With { _
				.ConstraintCount = ConstraintIndex,
				.MinConstraints = LowerBounds.ToArray,
				.MaxConstraints = UpperBounds.ToArray,
				.ColumnToConstraintDictionary = ColumnToConstraintDictionary,
				.ObjectiveType = ObjectiveType,
				.ObjectiveEntityType = ObjectiveEntityType,
				.ObjectiveIDPartOne = ObjectiveIDPartOne,
				.ObjectiveIDPartTwo = ObjectiveIDPartTwo
			}
			Return ProblemConstraintsData
		End Function

		''' <summary>
		''' Runs one full calculation with the fixed quantities already set and sums, per CalcPa_
		''' key, the results of the fixed materials only. Keys with no constraint are kept too, but
		''' the evaluator adds only those it finds in the constraint dictionary.
		''' </summary>
		Private Function GetFixedCalculatedValues(aRequest As RequestFullDTO, aFixedMaterialIds As List(Of Decimal)) As Dictionary(Of String, Double)
			Dim Response As New Dictionary(Of String, Double)

			'Quantity might be fixed to rolled up from Parent, if so we need to compute what the additional result from current formula
			If aFixedMaterialIds Is Nothing OrElse aFixedMaterialIds.Any = False Then Return Response

			Dim FormulationMaterial As FormulationMaterialDTO = aRequest.FormulaWorkbench.FormulationMaterial
			ExecuteSimpleCalculations(FormulationMaterial)
			Dim CalculatedParameters As List(Of FwbCalculationResultDTO) = FormulationMaterials.ComputeCalculatedParameters(aRequest)
			For Each CalculatedParameter As FwbCalculationResultDTO In CalculatedParameters
				' The same calculated parameter from several fixed materials accumulates into one
				' entry.
				If aFixedMaterialIds.Contains(CalculatedParameter.MaterialUniqueID) Then
					Dim CalculatedParameterID = String.Format(mCalcPaIDPattern, CalculatedParameter.ParameterID.ToString)
					Dim Value As Double = If(CalculatedParameter.Quantity.HasValue, CalculatedParameter.Quantity.Value, 0.0)
					If Response.ContainsKey(CalculatedParameterID) Then
						Response(CalculatedParameterID) += Value
					Else
						Response.Add(CalculatedParameterID, Value)
					End If
				End If
			Next

			Return Response
		End Function

		''' <summary>
		''' Called after quantities change and before rolled-up values are read, both by the
		''' evaluator and when fixed values are precomputed.
		''' </summary>
		Private Sub ExecuteSimpleCalculations(aRootMaterial As FormulationMaterialDTO)
			QuantityCalculator.CalculateAllMaterialQuantities(aRootMaterial)
			QuantityCalculator.CalculateParameterQuantities(aRootMaterial)
			QuantityCalculator.CalculatePriceQuantities(aRootMaterial)
		End Sub

		''' <summary>
		''' Returns Nothing when the named configuration or its parameter list is absent. Values
		''' that do not parse as numbers are skipped, so an empty list can be returned.
		''' </summary>
		Private Function GetSolverConfigurationParameters(aSolverConfigurationName As String) As List(Of LorriVioSolverParameter)
			Dim SolverConfiguration As SolverConfigurationElement = If(SolverConfigurations Is Nothing, Nothing, SolverConfigurations(aSolverConfigurationName))

			If SolverConfiguration IsNot Nothing AndAlso SolverConfiguration.SolverParameters IsNot Nothing Then
				Dim Parameters As New List(Of LorriVioSolverParameter)
				For Each SolverParameterElement As SolverParameterElement In SolverConfiguration.SolverParameters
					Dim DblValue As Double? = ConvertValueToDouble(SolverParameterElement.Value)

					If DblValue.HasValue Then
						Dim SolverParameter As New LorriVioSolverParameter()
						SolverParameter.Name = SolverParameterElement.Name
						SolverParameter.Value = DblValue.Value

						Parameters.Add(SolverParameter)
					End If
				Next

				Return Parameters
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Double.TryParse without a culture uses the current culture. "abc" yields Nothing rather
		''' than an exception.
		''' </summary>
		Private Function ConvertValueToDouble(aValue As String) As Double?
			Dim ValueDbl As Double
			If Double.TryParse(aValue, ValueDbl) Then
				Return ValueDbl
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Only direct children are updated. Children absent from the dictionary, which are the
		''' fixed ones, keep their quantity, and aVariables must have at least VariableCount
		''' entries.
		''' </summary>
		Private Sub SetQuantityValues(aRootMaterial As FormulationMaterialDTO, aMaterialToVariableDictionary As Dictionary(Of Decimal, Integer), aVariables As Double())
			For Each ChildMaterial As FormulationMaterialDTO In aRootMaterial.Children
				If aMaterialToVariableDictionary.ContainsKey(ChildMaterial.MaterialUniqueID) Then
					Dim variableIndex As Integer = aMaterialToVariableDictionary(ChildMaterial.MaterialUniqueID)
					ChildMaterial.Quantity = aVariables(variableIndex)
				End If
			Next
		End Sub

#End Region

	End Class

End Namespace
