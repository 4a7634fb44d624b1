Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Customizations.Interfaces.Model
Imports RnD.Utilities

Namespace Model
''' <summary>
''' Script-facing wrapper around a workflow DTO. Header fields are read-only, while a few fields are
''' editable and raise property change notifications. Attributes, access rights and info cards are
''' loaded on first read and cached.
''' </summary>
Public Class Workflow
    Inherits CustomizationObject(Of WorkflowFullDTO, EF.RndvWf)
    Implements IWorkflow

    Friend Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal aWorkflowFullDTO As WorkflowFullDTO, ByVal aApi As API.IAPI)
        MyBase.New(aWorkflowFullDTO, aApi)
    End Sub

#Region " Properties "

    ''' <summary>
    ''' Identifier of the Workflow. This is a system generated identifier.
    ''' </summary>
    Public ReadOnly Property [ID] As [Decimal]? Implements IWorkflow.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    ''' <summary>
    ''' Short description of the Workflow.
    ''' </summary>
    Public ReadOnly Property [ShortDescription] As [String] Implements IWorkflow.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
    End Property

    ''' <summary>
    ''' Workflow Template identifier.
    ''' </summary>
    Public ReadOnly Property [WorkflowTemplate] As [Decimal]? Implements IWorkflow.WorkflowTemplate
        Get
            Return InternalDTO.WorkflowTemplate
        End Get
    End Property

    ''' <summary>
    ''' Workflow Template Version.
    ''' </summary>
    Public ReadOnly Property [WorkflowTemplateVersion] As [Decimal]? Implements IWorkflow.WorkflowTemplateVersion
        Get
            Return InternalDTO.WorkflowTemplateVersion
        End Get
    End Property

    ''' <summary>
    ''' Short description of the Workflow Template.
    ''' </summary>
    Public ReadOnly Property [WorkflowTemplateShortDescription] As [String] Implements IWorkflow.WorkflowTemplateShortDescription
        Get
            Return InternalDTO.WorkflowTemplateShortDescription
        End Get
    End Property

    ''' <summary>
    ''' System identifier of the user that created the Workflow.
    ''' </summary>
    ''' <remarks>
    ''' This value is set the first time an Workflow is saved and cannot be modified afterwards.
    ''' </remarks>
    Public ReadOnly Property [CreatedById] As [Decimal]? Implements IWorkflow.CreatedById
        Get
            Return InternalDTO.CreatedBy
        End Get
    End Property

    ''' <summary>
    ''' Username identifier of the user that created the Workflow. 
    ''' </summary>
    ''' <remarks>
    ''' This value is set the first time an Workflow is saved and cannot be modified afterwards.
    ''' </remarks>
    Public ReadOnly Property [CreatedByUsername] As [String] Implements IWorkflow.CreatedByUsername
        Get
            Return InternalDTO.CreatedByUsername
        End Get
    End Property

    ''' <summary>
    ''' Date & time when the item was created.
    ''' </summary>
    ''' <remarks>
    ''' This value is set the first time an item is saved and cannot be modified afterwards.
    ''' </remarks>
    Public ReadOnly Property [CreatedOn] As [DateTimeOffset]? Implements IWorkflow.CreatedOn
        Get
            Return InternalDTO.CreatedOn
        End Get
    End Property

    ''' <summary>
    ''' Contains the AllowModify value that is based on the metadata of the types and roles that gives the user access to this item.
    ''' </summary>
    ''' <remarks>
    ''' <para>The AllowModify values go from the highest to the smallest value: ALLOW_ALWAYS, ALLOW_FALSE, ALLOW_TRUE, ALLOW_DO_NOT_SAVE.</para>
    ''' To find the AllowModify value, the Workflow Type of the item is collected first and checked against the roles the user belongs to.
    ''' For every role the user belongs to, the Access Control is checked and finally the role with the highest AllowModify value is used.
    ''' </remarks>
    Public ReadOnly Property [AllowModify] As AllowModify Implements IWorkflow.AllowModify
        Get
            Return InternalDTO.StatusAllowModify
        End Get
    End Property

    ''' <summary>
    ''' Defines whether the item is inactive or can be used. If NULL, then there is no status management applied for the item.
    ''' </summary>
    Public ReadOnly Property [IsActive] As NullableBool Implements IWorkflow.IsActive
        Get
            Return InternalDTO.Active
        End Get
    End Property

    ''' <summary>
    ''' Lifecycle Definition Status identifier. If NULL, then there is no status management applied for the item.
    ''' </summary>
    Public ReadOnly Property [Status] As [Decimal]? Implements IWorkflow.Status
        Get
            Return InternalDTO.[Status]
        End Get
    End Property

    ''' <summary>
    ''' Lifecycle Definition Status.
    ''' </summary>
    Public ReadOnly Property [StatusDescription] As [String] Implements IWorkflow.StatusDescription
        Get
            Return InternalDTO.StatusDescription
        End Get
    End Property

    ''' <summary>
    ''' Lifecycle identifier.
    ''' </summary>
    Public ReadOnly Property [LifeCycle] As [Decimal]? Implements IWorkflow.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    ''' <summary>
    ''' Lifecycle Version.
    ''' </summary>
    Public ReadOnly Property [LifeCycleVersion] As [Decimal]? Implements IWorkflow.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

    ''' <summary>
    ''' Description of the Lifecycle.
    ''' </summary>
    Public ReadOnly Property [LifeCycleDescription] As [String] Implements IWorkflow.LifeCycleDescription
        Get
            Return InternalDTO.LifeCycleDescription
        End Get
    End Property

    ''' <summary>
    ''' Contains the Access Right value that is based on the metadata of the types and roles that gives the user access to this item.
    ''' </summary>
    ''' <remarks>
    ''' To find the Access Right value, the Workflow Type of the item is collected first and checked against the roles the user belongs to. 
    ''' For every role the user belongs to, the Access Control is checked and finally the role with the highest Right is used.
    ''' </remarks>
    Public ReadOnly Property [AccessRight] As Common.Enums.AccessRight Implements IWorkflow.AccessRight
        Get
            Return InternalDTO.AccessRight
        End Get
    End Property

    ''' <summary>
    ''' Description of the item.
    ''' </summary>
    Public Property [Description] As [String] Implements IWorkflow.Description
        Get
            Return InternalDTO.Description
        End Get
        Set
            ' The value is stored and a change is raised only when it differs from the current
            ' one, so assigning the same text does not mark the object as modified.
            If [String].Compare(Value, Description) <> 0 Then
                InternalDTO.Description = Value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Execution start date of the Workflow Item.
    ''' </summary>
    Public Property [ExecutionStartDate] As [DateTimeOffset]? Implements IWorkflow.ExecutionStartDate
        Get
            Return InternalDTO.ExecutionStartDate
        End Get
        Set
            ' Object.Equals on DateTimeOffset compares the UTC instant, not the offset. For
            ' example, 10:00 +02:00 equals 08:00 +00:00, so assigning it is treated as no change
            ' and the stored offset stays as it was.
            If Not Object.Equals(Value, ExecutionStartDate) Then
                InternalDTO.ExecutionStartDate = Value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Execution end date of the Workflow Item.
    ''' </summary>
    Public Property [ExecutionEndDate] As [DateTimeOffset]? Implements IWorkflow.ExecutionEndDate
        Get
            Return InternalDTO.ExecutionEndDate
        End Get
        Set
            ' Same instant-based comparison as ExecutionStartDate. A change of offset alone is not
            ' stored.
            If Not Object.Equals(Value, ExecutionEndDate) Then
                InternalDTO.ExecutionEndDate = Value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Modification reason.
    ''' </summary>
    Public Property [ModifyReason] As [String] Implements IWorkflow.ModifyReason
        Get
            Return InternalDTO.ModifyReason
        End Get
        Set
            ' As with Description, a change is raised only when the text actually differs.
            If [String].Compare(Value, ModifyReason) <> 0 Then
                InternalDTO.ModifyReason = Value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IWorkflow.Attributes
        Get
            ' The cached attributes are dropped whenever the number of attribute rows tracked in
            ' the context for this workflow differs from the cached count, so rows added or
            ' removed elsewhere show up on the next read. ID.Value is read for each tracked row,
            ' so this assumes the workflow has an ID once attributes have been cached.
            If mAttributes IsNot Nothing AndAlso Context.RndvWfAu.Local.Where(Function(x) x.WF = ID.Value).Count() <> mAttributes.Count Then
                ResetAttributeCache()
            End If

            If mAttributes Is Nothing Then
                ' An empty list is treated like Nothing, so a workflow without attributes queries
                ' the store again each time the cache is rebuilt.
                If InternalDTO.Attributes Is Nothing OrElse Not InternalDTO.Attributes.Any() Then
                    Dim lAttributes = InstanceAPI.BusinessObjectFactory.WorkflowAttributes.GetHeaders(InternalDTO.ID).ToList()
                    InternalDTO.Attributes = lAttributes
                    ' The initial DTO gets a separate deep copy, so later edits to the working
                    ' list do not also change the loaded baseline.
                    InitialInternalDTO.Attributes = GetDeepCopy(lAttributes)
                End If
                mAttributes = WrapperConverter.GetAttributes(Of EF.RndvWfAu)(InternalDTO.Attributes, API, Me)
            End If

            Return mAttributes
        End Get
    End Property

    Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IWorkflow.AccessRights
        Get
            ' Unlike Attributes, there is no count check or reset here. Once wrapped, the access
            ' rights stay cached for the life of this object.
            If mAccessRights Is Nothing Then
                If InternalDTO.AccessRights Is Nothing OrElse Not InternalDTO.AccessRights.Any() Then
                    Dim lAccessRights = InstanceAPI.BusinessObjectFactory.WorkflowAccessRights _
                                                        .GetHeaders(InternalDTO.ID).ToList()
                    InternalDTO.AccessRights = lAccessRights
                    ' The baseline gets its own deep copy, as for attributes.
                    InitialInternalDTO.AccessRights = GetDeepCopy(lAccessRights)
                End If
                mAccessRights = WrapperConverter.GetAccessRights(InternalDTO.AccessRights, API, Me)
            End If

            Return mAccessRights
        End Get
    End Property

    Public ReadOnly Property InfoCards As IReadOnlyCollection(Of IInfoCard) Implements IWorkflow.InfoCards
        Get
            If mInfoCards Is Nothing Then
                If InternalDTO.InfoCards Is Nothing OrElse Not InternalDTO.InfoCards.Any() Then
                    ' Info cards are fetched through GetLazy rather than GetHeaders.
                    Dim lInfoCards = InstanceAPI.BusinessObjectFactory.WorkflowInfoCards.GetLazy(InternalDTO.ID).ToList()
                    InternalDTO.InfoCards = lInfoCards
                    ' The baseline gets its own deep copy, as for attributes.
                    InitialInternalDTO.InfoCards = GetDeepCopy(lInfoCards)
                End If
                mInfoCards = WrapperConverter.GetInfoCards(Of EF.RndvWfIc, EF.RndvWfIcAu, EF.RndvWfIi)(InternalDTO.InfoCards, API, Me)
            End If

            Return mInfoCards
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Defaults to True for every new instance.
    ''' </summary>
    Public Property DataLayerSyncronizationEnabled As Boolean = True Implements IWorkflow.DataLayerSyncronizationEnabled

    Friend Function GetAllTranslations() As IEnumerable(Of ITranslation) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetAllTranslations
        ' Property names in the returned translations are changed from entity names to
        ' customization names. SaveTranslations converts them back.
        Dim original = InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(Entity)

        For Each lTranslation As TranslationDTO In original
            AdaptToCustomizationPropertyNames(lTranslation.LocalizedProperties)
        Next

        Return original
    End Function

    Friend Overrides Function GetTranslationInstance(ByVal aLanguageId As Integer) As ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance
        Return MyBase.GetTranslationInstance(aLanguageId)
    End Function

    Friend Sub SaveTranslations(ByVal aTranslations As List(Of ITranslation)) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.SaveTranslations
        For Each lTranslation In aTranslations
            ' The caller's translation objects are changed in place to entity property names
            ' before the update. The list is not usable with customization names afterwards.
            AdaptToEntityPropertyNames(lTranslation.LocalizedProperties)
        Next

        InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(Entity, aTranslations)
    End Sub

    ''' <summary>
    ''' The export title is the short description, so it is Nothing when the short description is
    ''' Nothing.
    ''' </summary>
    Public Function GetExportTitle() As String Implements IWorkflow.GetExportTitle
        Return ShortDescription
    End Function

    ''' <summary>
    ''' Save the workflow.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        ' Saving goes through the workflow procedures. DirectCast throws InvalidCastException if
        ' InstanceAPI.Workflow is a different implementation.
        DirectCast(InstanceAPI.Workflow, API.Procedures.WorkflowProcedures).SaveWorkflowStandardProperties(Me)
    End Sub

#Region "Reset caches"

    ''' <summary>
    ''' Only the wrappers are dropped. InternalDTO.InfoCards is kept, so the next read rewraps the
    ''' existing data without querying again.
    ''' </summary>
    Public Sub ResetInfoCardsCache() Implements IWorkflow.ResetInfoCardsCache
        mInfoCards = Nothing
    End Sub

    ''' <summary>
    ''' Unlike the info card reset, this also clears the DTO list, so the next read of Attributes
    ''' reloads from the store instead of rewrapping the old data.
    ''' </summary>
    Public Sub ResetAttributeCache()
        mAttributes = Nothing
        InternalDTO.Attributes = Nothing
    End Sub

#End Region

    Private mInfoCards As IReadOnlyCollection(Of IInfoCard) = Nothing
    Private mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing
    Private mAccessRights As IReadOnlyCollection(Of IAccessRight) = Nothing

    ''' <summary>
    ''' Only collections that are already loaded are updated. Collections loaded later are wrapped
    ''' with the API current at that time.
    ''' </summary>
    Protected Overrides Sub PropagateAPI(ByVal aApi As API.IAPI)
        If mInfoCards IsNot Nothing Then
            For Each lInfoCard In mInfoCards
                ' Each wrapper must implement ICustomizationObject, or DirectCast throws
                ' InvalidCastException.
                lInfoCard.SetAPIInstance(aApi)
            Next
        End If

        If mAttributes IsNot Nothing Then
            For Each lAttribute In mAttributes
                lAttribute.SetAPIInstance(aApi)
            Next
        End If

        If mAccessRights IsNot Nothing Then
            For Each lAccessRight In mAccessRights
                lAccessRight.SetAPIInstance(aApi)
            Next
        End If
    End Sub

End Class
End Namespace
