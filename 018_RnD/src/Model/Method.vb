' Wraps one method record, identified by sample, parameter group, parameter and method keys with
' their nodes, as an editable business object over a DTO. The constructor looks the matching
' entity row up by those seven keys and refuses to build the object if none exists. Attributes and
' MethodCells load on first read: if the DTO lists are empty they are fetched from the business
' object factory and written back with UpdateCopy, then wrapped and cached in fields that
' PropagateAPI later updates. Editable setters write the DTO and notify only when the value
' changes. Translations are renamed between entity and customization property names on the way in
' and out, and CommitChanges passes the object to the API's SaveMethod.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.API
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Utilities
Imports RnD.EventManager
Imports PostSharp.Patterns.Model

Namespace Model
Public Class Method
	Inherits CustomizationObjectWithValues(Of MethodFullDTO, EF.RndvScMe)
	Implements IMethod

	''' <summary>
	''' Holds the entity row found by the constructor, so it is never Nothing once construction has
	''' finished.
	''' </summary>
	Private mRndvScMe As EF.RndvScMe
	''' <summary>
	''' Cached attribute wrappers; Nothing means the next Attributes read rebuilds them.
	''' </summary>
	Private mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing
	''' <summary>
	''' Cached method cell wrappers; no member of this class sets this field back to Nothing once it
	''' has been filled.
	''' </summary>
	Private mMethodCells As IReadOnlyCollection(Of IMethodCell) = Nothing

	Public Sub New(ByVal aMethodFullDTO As MethodFullDTO, ByVal aApi As IAPI)
		MyBase.New(aMethodFullDTO, aApi)
		Dim lContext = InstanceAPI.BusinessObjectFactory.GenericFactorySession.Context

		' The key properties read InternalDTO, so this lookup only works after MyBase.New has
		' stored the DTO.
		mRndvScMe = lContext.RndvScMe.FindFast(lContext, Sample, ParameterGroup, ParameterGroupNode, Parameter, ParameterNode, Method, MethodNode)

		' A missing row is fatal here.
		If mRndvScMe Is Nothing Then
			Throw New BusinessException("Method not found!")
		End If
	End Sub

	Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IMethod.Attributes
		Get
			' Count-based staleness check on locally tracked attribute entities matching the first
			' five keys. For example, 3 cached wrappers and 4 local matches clears the cache; a
			' count that still matches keeps the cache even if the entries changed.
			If mAttributes IsNot Nothing AndAlso Context.RndvScMeAu.Local.Where(Function(x) x.SC = Sample.Value AndAlso x.PG = ParameterGroup.Value AndAlso x.PGNODE = ParameterGroupNode.Value AndAlso x.PA = Parameter.Value AndAlso x.PANODE = ParameterNode.Value).Count() <> mAttributes.Count Then
				ResetAttributeCache()
			End If

			If mAttributes Is Nothing Then
				' Null and empty are treated alike, so an empty attribute list is fetched again on
				' every rebuild.
				If InternalDTO.Attributes Is Nothing OrElse Not InternalDTO.Attributes.Any() Then
					InternalDTO.Attributes = InstanceAPI.BusinessObjectFactory.SampleParameterMethodAttributes.GetAll(Sample.Value, ParameterGroup.Value, ParameterGroupNode.Value, Parameter.Value, ParameterNode.Value, Method.Value, MethodNode.Value)
					UpdateCopy(InternalDTO)
				End If
				' The object itself is passed to the wrapper converter, unlike the method cell
				' conversion below.
				mAttributes = WrapperConverter.GetAttributes(Of EF.RndvScMeAu)(InternalDTO.Attributes, API, Me)
			End If
			Return mAttributes
		End Get
	End Property

	Public ReadOnly Property MethodCells As IReadOnlyCollection(Of IMethodCell) Implements IMethod.MethodCells
		Get
			If mMethodCells Is Nothing Then
				' Same lazy pattern as Attributes, but with no staleness check, so cells stay
				' cached for the object's lifetime.
				If InternalDTO.MethodCells Is Nothing OrElse Not InternalDTO.MethodCells.Any() Then
					' Keys come straight from the DTO fields, which are the same values the key
					' properties return; the method key is InternalDTO.ID.
					InternalDTO.MethodCells = InstanceAPI.BusinessObjectFactory.SampleMethodCells.GetAll(InternalDTO.SampleId, InternalDTO.ParameterGroup, InternalDTO.ParameterGroupNode, InternalDTO.Parameter, InternalDTO.ParameterNode, InternalDTO.ID, InternalDTO.MethodNode)
					UpdateCopy(InternalDTO)
				End If
				mMethodCells = WrapperConverter.GetMethodCells(InternalDTO.MethodCells, API)
			End If
			Return mMethodCells
		End Get
	End Property

	Friend Function GetAllTranslations() As IEnumerable(Of ITranslation) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetAllTranslations
		' Translations are fetched for the underlying entity, which must implement
		' IHasLanguageEntity or the cast throws.
		Dim lTranslations = InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(DirectCast(Entity, IHasLanguageEntity))
		For Each lTranslation In lTranslations
			' Localized property names are renamed in place from entity names to customization
			' names before the list is returned.
			AdaptToCustomizationPropertyNames(lTranslation.LocalizedProperties)
		Next
		Return lTranslations
	End Function

	''' <summary>
	''' Only delegates to the base implementation; kept to satisfy the interface mapping.
	''' </summary>
	Friend Overrides Function GetTranslationInstance(ByVal aLanguageId As Integer) As ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance
		Return MyBase.GetTranslationInstance(aLanguageId)
	End Function

	Friend Sub SaveTranslations(ByVal aTranslations As List(Of ITranslation)) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.SaveTranslations
		For Each lTranslation In aTranslations
			' Mutates the caller's translation objects, renaming their properties back to entity
			' names before the update.
			AdaptToEntityPropertyNames(lTranslation.LocalizedProperties)
		Next
		InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(DirectCast(Entity, IHasLanguageEntity), aTranslations)
	End Sub

	Friend Overrides Sub CommitChanges()
		' Saving goes through the API rather than the base class, so the API decides how the DTO
		' is persisted.
		InstanceAPI.SaveMethod(Me)
	End Sub

#Region "Property Setters"
#Region "Generated Property Setters"
	''' <summary>
	''' Clears both the wrapper cache and the DTO list, so the next Attributes read fetches from the
	''' factory instead of rewrapping stale data.
	''' </summary>
	Private Sub ResetAttributeCache()
		mAttributes = Nothing
		InternalDTO.Attributes = Nothing
	End Sub

	''' <summary>
	''' Only pushes the API to wrappers already built; collections not yet loaded receive the API
	''' when they are created.
	''' </summary>
	Protected Overrides Sub PropagateAPI(ByVal aApi As IAPI)
		'add only unique properties

		If mAttributes IsNot Nothing Then
			For Each lAttribute In mAttributes
				lAttribute.SetAPIInstance(aApi)
			Next
		End If

		If mMethodCells IsNot Nothing Then
			For Each lMethodCell In mMethodCells
				lMethodCell.SetAPIInstance(aApi)
			Next
		End If
	End Sub

	''' <summary>
	''' Key properties are read-only views of the DTO; together they form the seven-part key used by
	''' the constructor lookup and the attribute fetch.
	''' </summary>
	Public ReadOnly Property Sample As Decimal? Implements IMethod.Sample
		Get
			Return InternalDTO.SampleId
		End Get
	End Property

	Public ReadOnly Property ParameterGroup As Decimal? Implements IMethod.ParameterGroup
		Get
			Return InternalDTO.ParameterGroup
		End Get
	End Property

	Public ReadOnly Property ParameterGroupNode As Decimal? Implements IMethod.ParameterGroupNode
		Get
			Return InternalDTO.ParameterGroupNode
		End Get
	End Property

	Public ReadOnly Property Parameter As Decimal? Implements IMethod.Parameter
		Get
			Return InternalDTO.Parameter
		End Get
	End Property

	Public ReadOnly Property ParameterNode As Decimal? Implements IMethod.ParameterNode
		Get
			Return InternalDTO.ParameterNode
		End Get
	End Property

	Public ReadOnly Property Method As Decimal? Implements IMethod.Method
		Get
			' The method key is stored as the DTO's ID.
			Return InternalDTO.ID
		End Get
	End Property

	Public ReadOnly Property MethodNode As Decimal? Implements IMethod.MethodNode
		Get
			Return InternalDTO.MethodNode
		End Get
	End Property

	Public ReadOnly Property Reanalysis As Decimal? Implements IMethod.Reanalysis
		Get
			Return InternalDTO.Reanalysis
		End Get
	End Property

	''' <summary>
	''' This and the other read-only mirrors are excluded from automatic change notification because
	''' they have no setter that changes state here.
	''' </summary>
	<IgnoreAutoChangeNotification>
	Public ReadOnly Property IsActive As NullableBool Implements IMethod.IsActive
		Get
			Return InternalDTO.Active
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property Status As Decimal? Implements IMethod.Status
		Get
			Return InternalDTO.Status
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property ExecutorUserName As String Implements IMethod.ExecutorUserName
		Get
			Return InternalDTO.ExecutorUsername
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property PlannedExecutorUserName As String Implements IMethod.PlannedExecutorUserName
		Get
			Return InternalDTO.PlannedExecutorUsername
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property StatusDescription As String Implements IMethod.StatusDescription
		Get
			Return InternalDTO.StatusDescription
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property MethodDefinitionVersion As Decimal? Implements IMethod.MethodDefinitionVersion
		Get
			' Reads the DTO's Version field.
			Return InternalDTO.Version
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property ManuallyEntered As NullableBool Implements IMethod.ManuallyEntered
		Get
			Return InternalDTO.ManuallyEntered
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property SampleShortDescription As String Implements IMethod.SampleShortDescription
		Get
			Return InternalDTO.SampleShortDescription
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property ManuallyAdded As NullableBool Implements IMethod.ManuallyAdded
		Get
			Return InternalDTO.ManuallyAdded
		End Get
	End Property

	''' <summary>
	''' Short description of MC / Method
	''' </summary>
	Public Property ShortDescription As String Implements IMethod.ShortDescription
		Get
			Return InternalDTO.ShortDescription
		End Get
		Set(ByVal value As String)
			' String.Compare is case-sensitive and treats Nothing as equal to Nothing, so
			' assigning "mg" over "MG" notifies, while assigning Nothing over Nothing does
			' nothing.
			If Not (String.Compare(value, ShortDescription) = 0) Then
				InternalDTO.ShortDescription = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property
	''' <summary>
	''' Description of MC / Method
	''' </summary>
	Public Property Description As String Implements IMethod.Description
		Get
			Return InternalDTO.Description
		End Get
		Set(ByVal value As String)
			If Not (String.Compare(value, Description) = 0) Then
				InternalDTO.Description = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property
	''' <summary>
	''' Is Method Completed
	''' </summary>
	<IgnoreAutoChangeNotification>
	Public ReadOnly Property Completed As Boolean? Implements IMethod.Completed
		Get
			Return InternalDTO.Completed
		End Get
	End Property
	''' <summary>
	''' Unit of MC / Method value
	''' </summary>
	Public Property Unit As String Implements IMethod.Unit
		Get
			Return InternalDTO.Unit
		End Get
		Set(ByVal value As String)
			If Not (String.Compare(value, Unit) = 0) Then
				InternalDTO.Unit = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property
	''' <summary>
	''' Format of the MC / Method value
	''' </summary>
	Public Property Format As String Implements IMethod.Format
		Get
			Return InternalDTO.Format
		End Get
		Set(ByVal value As String)
			If Not (String.Compare(value, Format) = 0) Then
				InternalDTO.Format = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property ValueS As String Implements IMethod.ValueS
		Get
			Return InternalDTO.ValueS
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property ValueF As Double? Implements IMethod.ValueF
		Get
			Return InternalDTO.ValueF
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property AllowModify As AllowModify Implements IMethod.AllowModify
		Get
			' Comes from the status-driven StatusAllowModify field, not a field of the method
			' itself.
			Return InternalDTO.StatusAllowModify
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property LifeCycle As Decimal? Implements IMethod.LifeCycle
		Get
			Return InternalDTO.LifeCycle
		End Get
	End Property

	<IgnoreAutoChangeNotification>
	Public ReadOnly Property LifeCycleVersion As Decimal? Implements IMethod.LifeCycleVersion
		Get
			Return InternalDTO.LifeCycleVersion
		End Get
	End Property

	''' <summary>
	''' These flags and dates are marked for publication under the DirtyEvent topic in addition to
	''' the property change notification.
	''' </summary>
	<EventPublication("DirtyEvent")>
	Public Property ConfirmComplete As NullableBool Implements IMethod.ConfirmComplete
		Get
			Return InternalDTO.ConfirmComplete
		End Get
		Set(ByVal value As NullableBool)
			' The DTO is written and the change raised only when IsEqualTo reports a difference,
			' so repeated assignments of the same value stay silent.
			If Not IsEqualTo(value, ConfirmComplete) Then
				InternalDTO.ConfirmComplete = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property

	<EventPublication("DirtyEvent")>
	Public Property Calibration As NullableBool Implements IMethod.Calibration
		Get
			Return InternalDTO.Calibration
		End Get
		Set(ByVal value As NullableBool)
			If Not IsEqualTo(value, Calibration) Then
				InternalDTO.Calibration = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property

	<EventPublication("DirtyEvent")>
	Public Property Executor As Decimal? Implements IMethod.Executor
		Get
			Return InternalDTO.Executor
		End Get
		Set(ByVal value As Decimal?)
			If Not IsEqualTo(value, Executor) Then
				InternalDTO.Executor = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property

	<EventPublication("DirtyEvent")>
	Public Property PlannedExecutor As Decimal? Implements IMethod.PlannedExecutor
		Get
			Return InternalDTO.PlannedExecutor
		End Get
		Set(ByVal value As Decimal?)
			If Not IsEqualTo(value, PlannedExecutor) Then
				InternalDTO.PlannedExecutor = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property

	<EventPublication("DirtyEvent")>
	Public Property ExecutionEndDate As DateTimeOffset? Implements IMethod.ExecutionEndDate
		Get
			' The value is read from InternalDTO, which is where the setter writes.
			Return InternalDTO.ExecutionEndDate
		End Get
		Set(ByVal value As DateTimeOffset?)
			' The comparison uses the getter, which is InternalDTO.ExecutionEndDate.
			If Not Equals(value, ExecutionEndDate) Then
				InternalDTO.ExecutionEndDate = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property

	<EventPublication("DirtyEvent")>
	Public Property ExecutionStartDate As DateTimeOffset? Implements IMethod.ExecutionStartDate
		Get
			Return InternalDTO.ExecutionStartDate
		End Get
		Set(ByVal value As DateTimeOffset?)
			' Equals works on boxed nullables: two Nothing values are equal, and DateTimeOffset
			' equality compares instants. So 10:00+02:00 replacing 08:00+00:00 counts as unchanged
			' and is not written, and the stored offset is kept.
			If Not Equals(value, ExecutionStartDate) Then
				InternalDTO.ExecutionStartDate = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property

	<EventPublication("DirtyEvent")>
	Public Property AssignDate As DateTimeOffset? Implements IMethod.AssignDate
		Get
			Return InternalDTO.AssignDate
		End Get
		Set(ByVal value As DateTimeOffset?)
			' Uses the same instant-based comparison as the execution dates, so changing only the
			' offset of the assign date is ignored.
			If Not Equals(value, AssignDate) Then
				InternalDTO.AssignDate = value
				NotifyPropertyChanged()
			End If
		End Set
	End Property
#End Region
#End Region
End Class
End Namespace
