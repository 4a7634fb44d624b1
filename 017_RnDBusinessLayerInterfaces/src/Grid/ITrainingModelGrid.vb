Imports RnD.Model.EF
Imports RnD.Common.Attributes
Imports RnD.Common
Namespace Grid
	Partial Public Interface ITrainingGrid
		Inherits  ITrainingModelGrid(Of Model.RequestTemplateHeaderDTO)
	End Interface

	Partial Public Interface ITrainingModelGrid(Of DTO As Model.RequestTemplateHeaderDTO)
		Inherits ISimpleIdentifiedGrid(Of Model.RequestTemplateHeaderDTO)
		Property CommonScopeOnly As Boolean
		Property ShowTrainingSessions As Boolean
		Property ShowTrainingDetails As Boolean

		''' <summary>
		''' Filter only on training objects that are not attached into Training session
		'''</summary>
		'''<remarks>
		''' Used into PL_AddRequestToTrainingDialog
		''' Can be overriden into TP and CC Proper
		'''</remarks>
		Property FilterOnNotAttached As Boolean
		Property FilterOnApproved As Boolean
		''' <summary>
		''' Marked as an equality filter. The flags above carry no SimpleFilter attribute.
		''' </summary>
		<SimpleFilter(FilterOperator.Equal)> Property OnlyTraining As Boolean

		''' <summary>
		''' Also an equality filter; the attribute applies to the property on the next line.
		''' </summary>
		<SimpleFilter(FilterOperator.Equal)>
		Property OnlyTrainingSession As Boolean
	End Interface
End Namespace
