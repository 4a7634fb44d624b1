Imports System.Runtime.Serialization
Imports Newtonsoft.Json
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF
Imports RnD.Utilities

Namespace Model
    Partial Public Class Parameter
        Inherits CustomizationObjectWithValues(Of ParameterFullDTO, RndvScPa)
        Implements IParameter

#Region "Public methods"

#Region "Constructors"
        Public Sub New(ByVal aParamterFullDTO As ParameterFullDTO, ByVal aApi As API.IAPI)
            MyBase.New(aParamterFullDTO, aApi)
        End Sub
#End Region

        ''' <summary>
        ''' Gets the attributes.
        ''' </summary>
        ''' <value>
        ''' The attributes.
        ''' </value>
        Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IParameter.Attributes
            Get
                If (mAttributes IsNot Nothing) Then
                    Dim lContextAttributes As Integer = Context.RndvScPaAu.Local.Where(Function(x) x.SC = Sample.Value AndAlso x.PG = ParameterGroup.Value AndAlso x.PGNODE = ParameterGroupNode.Value AndAlso x.PA = Parameter.Value AndAlso x.PANODE = ParameterNode.Value).Count()

                    ' check if all items exist
                    If (lContextAttributes <> mAttributes.Count) Then
                        ' reset cache
                        ResetAttributeCache()
                    End If
                End If

                If (mAttributes Is Nothing) Then
                    ' update DTO if necessary
                    If (
                        Me.InternalDTO.Attributes Is Nothing OrElse
                        Not Me.InternalDTO.Attributes.Any()
                        ) Then
                        Me.InternalDTO.Attributes = InstanceAPI.BusinessObjectFactory.SampleParameterAttributes.GetAll(Sample.Value, ParameterGroup.Value, ParameterGroupNode.Value, Parameter.Value, ParameterNode.Value)
                        UpdateCopy(Me.InternalDTO)
                    End If

                    ' update entity
                    mAttributes = WrapperConverter.GetAttributes(Of RndvScPaAu)(Me.InternalDTO.Attributes, Me.API, Me)
                End If

                Return mAttributes
            End Get
        End Property

        ''' <summary>
        ''' Gets the access rights.
        ''' </summary>
        ''' <value>
        ''' The access rights.
        ''' </value>
        Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IParameter.AccessRights
            Get
                If (mAccessRights Is Nothing) Then
                    ' update DTO if necessary
                    If (
                       Me.InternalDTO.AccessRights Is Nothing OrElse
                       Not Me.InternalDTO.AccessRights.Any()
                       ) Then
                        ' load instance from DTO (if not already done)
                        ' update entity
                        Me.InternalDTO.AccessRights = InstanceAPI.BusinessObjectFactory.SampleParameterAccessRights.GetHeaders(
                            Me.InternalDTO.SampleId.Value,
                            Me.InternalDTO.ParameterGroup.Value,
                            Me.InternalDTO.ParameterGroupNode.Value,
                            Me.InternalDTO.Parameter.Value,
                            Me.InternalDTO.ParameterNode.Value)

                        UpdateCopy(Me.InternalDTO)
                    End If
                    ' update entity
                    mAccessRights = WrapperConverter.GetAccessRights(Me.InternalDTO.AccessRights, Me.API, Me)
                End If

                Return mAccessRights
            End Get
        End Property

        ''' <summary>
        ''' Gets the methods.
        ''' </summary>
        ''' <value>
        ''' The methods.
        ''' </value>
        Public ReadOnly Property Methods As IReadOnlyCollection(Of IMethod) Implements IParameter.Methods
            Get
                If (mMethods IsNot Nothing) Then
                    Dim lContextMethods As Integer = Context.RndvScMe.Local.Where(Function(x) x.SC = Sample.Value AndAlso x.PG = ParameterGroup.Value AndAlso x.PGNODE = ParameterGroupNode.Value AndAlso x.PA = Parameter.Value AndAlso x.PANODE = ParameterNode.Value).Count()

                    ' check if all items exist
                    If (lContextMethods <> mMethods.Count) Then
                        ' reset cache
                        ResetMethodsCache()
                    End If
                End If

                If (mMethods Is Nothing) Then
                    ' update DTO if necessary
                    If (
                       Me.InternalDTO.Methods Is Nothing OrElse
                       Not Me.InternalDTO.Methods.Any()
                       ) Then
                        ' load instance from DTO (if not already done)
                        ' update entity
                        Me.InternalDTO.Methods = InstanceAPI.BusinessObjectFactory.SampleParameterMethods.GetHeaders(
                            Me.InternalDTO.SampleId,
                            Me.InternalDTO.ParameterGroup,
                            Me.InternalDTO.ParameterGroupNode,
                            Me.InternalDTO.Parameter,
                            Me.InternalDTO.ParameterNode)

                        UpdateCopy(Me.InternalDTO)
                    End If
                    ' update entity
                    mMethods = WrapperConverter.GetMethods(Me.InternalDTO.Methods, Me.API)
                End If

                Return mMethods.Where(Function(x) x.Sample.Value = Me.InternalDTO.SampleId.Value AndAlso x.ParameterGroup.Value = Me.InternalDTO.ParameterGroup.Value AndAlso x.ParameterGroupNode.Value = Me.InternalDTO.ParameterGroupNode.Value AndAlso x.Parameter.Value = Me.InternalDTO.Parameter.Value AndAlso x.ParameterNode.Value = Me.InternalDTO.ParameterNode.Value).ToList()
            End Get
        End Property

        ''' <summary>
        ''' Gets the specs.
        ''' </summary>
        ''' <value>
        ''' The specs.
        ''' </value>
        Public ReadOnly Property Specs As IReadOnlyCollection(Of ISpecSet) Implements IParameter.Specs
            Get
                If (mSpecs Is Nothing) Then
                    ' update DTO if necessary
                    If (
                        Me.InternalDTO.AllSpecs Is Nothing OrElse
                        Not Me.InternalDTO.AllSpecs.Any()
                        ) Then
                        ' load instance from DTO (if not already done)
                        ' update entity
                        Me.InternalDTO.AllSpecs = InstanceAPI.BusinessObjectFactory.SampleParametersSpecs.GetSpecHeaders(
                            Me.InternalDTO.SampleId,
                            Me.InternalDTO.ParameterGroup,
                            Me.InternalDTO.ParameterGroupNode,
                            Me.InternalDTO.Parameter,
                            Me.InternalDTO.ParameterNode
                        )
                        UpdateCopy(Me.InternalDTO)
                    End If

                    ' update entity
                    mSpecs = WrapperConverter.GetAllSpecs(Me.InternalDTO.AllSpecs, Me.API)
                End If

                Return mSpecs
            End Get
        End Property
#End Region

#Region "Internal methods"

#End Region

#Region "Private and protected methods"

        ''' <summary>
        ''' Retrieves all translations related to the current object.
        ''' </summary>
        ''' <returns>
        ''' An <see cref="IEnumerable(Of RnD.Common.Interfaces.ITranslation)" />
        ''' containing all translations.
        ''' </returns>
        Friend Function GetAllTranslations() As IEnumerable(Of ITranslation) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetAllTranslations
            Dim lResult As List(Of TranslationDTO) = InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(Me.Entity)
            For Each lTranslation As TranslationDTO In lResult
                AdaptToCustomizationPropertyNames(lTranslation.LocalizedProperties)
            Next

            Return lResult
        End Function

        ''' <summary>
        ''' Creates and returns a translation instance for the provided
        ''' language ID.
        ''' </summary>
        ''' <param name="aLanguageId">The language ID for which to return the translations instance.</param>
        ''' <returns>
        ''' A translation instance with the given language ID.
        ''' </returns>
        Friend Overrides Function GetTranslationInstance(aLanguageId As Integer) As ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance
            Return MyBase.GetTranslationInstance(aLanguageId)
        End Function

        ''' <summary>
        ''' Saves the provided translations in a single hit to the DB.
        ''' </summary>
        ''' <param name="aTranslations">The translations to save.</param>
        Friend Sub SaveTranslations(aTranslations As List(Of ITranslation)) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.SaveTranslations
            For Each lTranslation As ITranslation In aTranslations
                AdaptToEntityPropertyNames(lTranslation.LocalizedProperties)
            Next

            InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(Me.Entity, aTranslations)
        End Sub

        ''' <summary>
        ''' Gets the title for the ExportObject.
        ''' </summary>
        ''' <returns>The ExportObject title.</returns>
        Public Function GetExportTitle() As String Implements Global.RnD.Model.BaseTypes.ICustomizationExportableObject.GetExportTitle
            Return ShortDescription
        End Function

        Friend Overrides Sub CommitChanges()
            Me.InstanceAPI.SaveParameter(Me)
        End Sub
#End Region

#Region "Reset Caches"
        ''' <summary>
        ''' Resets the attribute cache.
        ''' </summary>
        Private Sub ResetAttributeCache()
            ' clear cached data
            mAttributes = Nothing
            Me.InternalDTO.Attributes = Nothing
        End Sub

        ''' <summary>
        ''' Resets the methods cache.
        ''' </summary>
        Public Sub ResetMethodsCache() Implements Global.RnD.Model.IParameter.ResetMethodsCache
            ' clear cached data
            mMethods = Nothing
            Me.InternalDTO.Methods = Nothing
        End Sub
#End Region

#Region "Handle ValueF and ValueS Change to raise ValueChanged event"
        Private Shared ReadOnly mValueS_STR As String = NameOf(ValueS)
        Private Shared ReadOnly mValueF_NUMERIC As String = NameOf(ValueF)
#End Region

#Region "Overrides"
        ''' <summary>
        ''' Sets the API instance on all child items recursively.
        ''' </summary>
        ''' <param name="aApi">
        ''' The API instance.
        ''' </param>
        ''' <remarks>
        ''' This method performs no checks as to whether the given instance is newer
        ''' or has different settings, so it should always be preceded by the relevant
        ''' checks.
        ''' </remarks>
        Protected Overrides Sub PropagateAPI(ByVal aApi As API.IAPI)
            If (mAttributes IsNot Nothing) Then
                For Each lAttribute In mAttributes
                    lAttribute.SetAPIInstance(aApi)
                Next
            End If
            If (mAccessRights IsNot Nothing) Then
                For Each lAccessRight In mAccessRights
                    lAccessRight.SetAPIInstance(aApi)
                Next
            End If
            If (mMethods IsNot Nothing) Then
                For Each lMethod In mMethods
                    lMethod.SetAPIInstance(aApi)
                Next
            End If
            If (mSpecs IsNot Nothing) Then
                For Each lSpec In mSpecs
                    lSpec.SetAPIInstance(aApi)
                Next
            End If
        End Sub
#End Region

#Region "Data members and their public properties"
        <IgnoreOnCopy>
        Private mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing

        <IgnoreOnCopy>
        Private mAccessRights As IReadOnlyCollection(Of IAccessRight) = Nothing

        <IgnoreOnCopy>
        Private mSpecs As IReadOnlyCollection(Of ISpecSet) = Nothing

        <IgnoreOnCopy>
        Private mMethods As IReadOnlyCollection(Of IMethod) = Nothing

#Region "Section read-only properties"
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.Sample" />
        ''' <keywords>Sample_SC</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property Sample As Decimal? Implements IParameter.Sample
            Get
                Return InternalDTO.SampleId
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ParameterGroup" />
        ''' <keywords>ParameterGroup_PG</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ParameterGroup As Decimal? Implements IParameter.ParameterGroup
            Get
                Return InternalDTO.ParameterGroup
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ParameterGroupNode" />
        ''' <keywords>ParameterGroupNode_PGNODE</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ParameterGroupNode As Decimal? Implements IParameter.ParameterGroupNode
            Get
                Return InternalDTO.ParameterGroupNode
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.Parameter" />
        ''' <keywords>Parameter_PA</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property Parameter As Decimal? Implements IParameter.Parameter
            Get
                Return InternalDTO.Parameter
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.Version" />
        ''' <keywords>Version_VERSION</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property Version As Decimal? Implements IParameter.Version
            Get
                Return InternalDTO.Version
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ParameterNode" />
        ''' <keywords>ParameterNode_PANODE</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ParameterNode As Decimal? Implements IParameter.ParameterNode
            Get
                Return InternalDTO.ParameterNode
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ParameterGroupShortDescription" />
        ''' <keywords>ParameterGroupShortDescription_PG_SHORT_DESC</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ParameterGroupShortDescription As String Implements IParameter.ParameterGroupShortDescription
            Get
                Return InternalDTO.ParameterGroupShortDescription
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.AllowModify" />
        ''' <keywords>AllowModify</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property AllowModify As AllowModify Implements Global.RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle.AllowModify
            Get
                Return InternalDTO.StatusAllowModify
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ExecutorUserName" />
        ''' <keywords>ExecutorUserName</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ExecutorUserName As String Implements IParameter.ExecutorUserName
            Get
                Return InternalDTO.ExecutorUsername
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.PlannedExecutorUserName" />
        ''' <keywords>PlannedExecutorUserName</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property PlannedExecutorUserName As String Implements IParameter.PlannedExecutorUserName
            Get
                Return InternalDTO.PlannedExecutorUsername
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.IsActive" />
        ''' <keywords>Active</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property IsActive As NullableBool Implements IParameter.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.Status" />
        ''' <keywords>Status</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property Status As Decimal? Implements IParameter.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.StatusDescription" />
        ''' <keywords>StatusDescription</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property StatusDescription As String Implements IParameter.StatusDescription
            Get
                Return InternalDTO.StatusDescription
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.AssignedByUserName" />
        ''' <keywords>AssignedByUsername</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property AssignedByUsername As String Implements IParameter.AssignedByUserName
            Get
                Return InternalDTO.AssignedByUsername
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.LifeCycle" />
        ''' <keywords>LifeCycle</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property LifeCycle As Decimal? Implements IParameter.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.LifeCycleVersion" />
        ''' <keywords>LifeCycleVersion</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IParameter.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.Reanalysis" />
        ''' <keywords>Reanalysis</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property Reanalysis As Decimal? Implements IParameter.Reanalysis
            Get
                Return InternalDTO.Reanalysis
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ValidSpecsA" />
        ''' <keywords>ValidSpecsA</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ValidSpecsA As ValidationType Implements IParameter.ValidSpecsA
            Get
                Return InternalDTO.ValidSpecsA
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ValidSpecsB" />
        ''' <keywords>ValidSpecsB</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ValidSpecsB As ValidationType Implements IParameter.ValidSpecsB
            Get
                Return InternalDTO.ValidSpecsB
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ValidSpecsC" />
        ''' <keywords>ValidSpecsC</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ValidSpecsC As ValidationType Implements IParameter.ValidSpecsC
            Get
                Return InternalDTO.ValidSpecsC
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ValidLimitsA" />
        ''' <keywords>ValidLimitsA</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ValidLimitsA As ValidationType Implements IParameter.ValidLimitsA
            Get
                Return InternalDTO.ValidLimitsA
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ValidLimitsB" />
        ''' <keywords>ValidLimitsB</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ValidLimitsB As ValidationType Implements IParameter.ValidLimitsB
            Get
                Return InternalDTO.ValidLimitsB
            End Get
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ValidLimitsC" />
        ''' <keywords>ValidLimitsC</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public ReadOnly Property ValidLimitsC As ValidationType Implements IParameter.ValidLimitsC
            Get
                Return InternalDTO.ValidLimitsC
            End Get
        End Property
#End Region
#Region "Section read-write properties"

        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.Executor" />
        ''' <keywords>Executor</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property Executor As Decimal? Implements IParameter.Executor
            Get
                Return InternalDTO.Executor
            End Get
            Set(value As Decimal?)
                If (value.IsEqualTo(Executor)) Then
                    Return
                End If

                InternalDTO.Executor = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.PlannedExecutor" />
        ''' <keywords>PlannedExecutor</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property PlannedExecutor As Decimal? Implements IParameter.PlannedExecutor
            Get
                Return InternalDTO.PlannedExecutor
            End Get
            Set(value As Decimal?)
                If (value.IsEqualTo(PlannedExecutor)) Then
                    Return
                End If

                InternalDTO.PlannedExecutor = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ConfirmUid" />
        ''' <keywords>ConfirmUid</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property ConfirmUid As NullableBool Implements IParameter.ConfirmUid
            Get
                Return InternalDTO.ConfirmUid
            End Get
            Set(value As NullableBool)
                If (value.IsEqualTo(ConfirmUid)) Then
                    Return
                End If

                InternalDTO.ConfirmUid = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ShortDescription" />
        ''' <keywords>ShortDescription</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property ShortDescription As String Implements IParameter.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
            Set(value As String)
                If (String.Compare(value, ShortDescription) = 0) Then
                    Return
                End If

                InternalDTO.ShortDescription = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.Description" />
        ''' <keywords>Description</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property Description As String Implements IParameter.Description
            Get
                Return InternalDTO.Description
            End Get
            Set(value As String)
                If (String.Compare(value, Description) = 0) Then
                    Return
                End If

                InternalDTO.Description = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' For a SampPa, ValueF must be the convertion into the double of ValueS
        ''' based on <see cref="Format"/> format.
        ''' </summary>
        ''' <value>
        ''' The valueF.
        ''' </value>
        <DataMember>
        Public Property ValueF As Double? Implements IParameter.ValueF
            Get
                Return InternalDTO.ValueF
            End Get
            Set(value As Double?)
                If (Object.Equals(value, ValueF)) Then
                    Return
                End If

                InternalDTO.ValueF = value
                ValueChanged(mValueF_NUMERIC, value)
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ValueS" />
        ''' <keywords>ValueS</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property ValueS As String Implements IParameter.ValueS
            Get
                Return InternalDTO.ValueS
            End Get
            Set(value As String)
                If (String.Compare(value, ValueS) = 0) Then
                    Return
                End If

                InternalDTO.ValueS = value
                ValueChanged(mValueS_STR, value)
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.Unit" />
        ''' <keywords>Unit</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property Unit As String Implements IParameter.Unit
            Get
                Return InternalDTO.Unit
            End Get
            Set(value As String)
                If (String.Compare(value, Unit) = 0) Then
                    Return
                End If

                InternalDTO.Unit = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.AllowAnyMethod" />
        ''' <keywords>AllowAnyMethod</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property AllowAnyMethod As NullableBool Implements IParameter.AllowAnyMethod
            Get
                Return InternalDTO.AllowAnyMethod
            End Get
            Set(value As NullableBool)
                If (value.IsEqualTo(AllowAnyMethod)) Then
                    Return
                End If

                InternalDTO.AllowAnyMethod = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ManuallyEntered" />
        ''' <keywords>ManuallyEntered</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property ManuallyEntered As NullableBool Implements IParameter.ManuallyEntered
            Get
                Return InternalDTO.ManuallyEntered
            End Get
            Set(value As NullableBool)
                If (value.IsEqualTo(ManuallyEntered)) Then
                    Return
                End If

                InternalDTO.ManuallyEntered = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ManuallyAdded" />
        ''' <keywords>ManuallyAdded</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property ManuallyAdded As NullableBool Implements IParameter.ManuallyAdded
            Get
                Return InternalDTO.ManuallyAdded
            End Get
            Set(value As NullableBool)
                If (value.IsEqualTo(ManuallyAdded)) Then
                    Return
                End If

                InternalDTO.ManuallyAdded = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.AssignDate" />
        ''' <keywords>AssignDate</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property AssignDate As DateTimeOffset? Implements IParameter.AssignDate
            Get
                Return InternalDTO.AssignDate
            End Get
            Set(value As DateTimeOffset?)
                If (Object.Equals(value, AssignDate)) Then
                    Return
                End If

                InternalDTO.AssignDate = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.AssignedBy" />
        ''' <keywords>AssignedBy</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property AssignedBy As Decimal? Implements IParameter.AssignedBy
            Get
                Return InternalDTO.AssignedBy
            End Get
            Set(value As Decimal?)
                If (value.IsEqualTo(AssignedBy)) Then
                    Return
                End If

                InternalDTO.AssignedBy = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.Format" />
        ''' <keywords>Format</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property Format As String Implements IParameter.Format
            Get
                Return InternalDTO.Format
            End Get
            Set(value As String)
                If (String.Compare(value, InternalDTO.Format) = 0) Then
                    Return
                End If

                InternalDTO.Format = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.CalculationMethod" />
        ''' <keywords>CalculationMethod</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property CalculationMethod As CalculationMethod Implements IParameter.CalculationMethod
            Get
                Return InternalDTO.CalculationMethod
            End Get
            Set(value As CalculationMethod)
                If (value.IsEqualTo(CalculationMethod)) Then
                    Return
                End If

                InternalDTO.CalculationMethod = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ExecutionEndDate" />
        ''' <keywords>ExecutionEndDate</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property ExecutionEndDate As DateTimeOffset? Implements IParameter.ExecutionEndDate
            Get
                Return InternalDTO.ExecutionEndDate
            End Get
            Set(value As DateTimeOffset?)
                If (Object.Equals(value, ExecutionEndDate)) Then
                    Return
                End If

                InternalDTO.ExecutionEndDate = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <inheritdoc
        '''     cref="RnD.Customizations.Interfaces.IParameterHeader.ExecutionStartDate" />
        ''' <keywords>ExecutionStartDate</keywords>
        ''' <autogeneratedoc />
        <DataMember>
        Public Property ExecutionStartDate As DateTimeOffset? Implements IParameter.ExecutionStartDate
            Get
                Return InternalDTO.ExecutionStartDate
            End Get
            Set(value As DateTimeOffset?)
                If (Object.Equals(value, ExecutionStartDate)) Then
                    Return
                End If

                InternalDTO.ExecutionStartDate = value
                NotifyPropertyChanged()
            End Set
        End Property
#End Region
#Region "Section custom SampPa customization"
#Region "Custom query properties"
#End Region
#End Region
#End Region

    End Class
End Namespace
