' Implements the workflow business object over the RndvWf entity. It reads single headers, full
' views and filtered pages, creates workflows from an active template, and updates or completes
' them. Read paths load an RndvWf row, map it through the WorkflowAssembler and add names,
' attributes, access rights, info cards or lifecycle statuses. Creation builds a row with
' defaults, logs a history event and adds the row, then creates attributes and info cards, links
' samples and places them in free worksheet rows. Update checks authorization before anything
' changes. Every helper is created lazily and shares this instance's Session.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Workflow
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Workflow
Public Partial Class Workflow
    Inherits BusinessObject
    Implements IWorkflow
#Region "Vars"
    ''' <summary>
    ''' One logger is shared by all instances. Create uses it to record the requested template.
    ''' </summary>
    Private ReadOnly Shared Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(Workflow))
#End Region

#Region "Properties"
#Region "Assemblers"
    Private mAssembler As ModelAssemblers.WorkflowAssembler
    ''' <summary>
    ''' Built on first access and reused for the life of this object. The properties below follow
    ''' the same lazy pattern, each helper taking this object's Session.
    ''' </summary>
    Public ReadOnly Property Assembler As ModelAssemblers.WorkflowAssembler
        Get
            If mAssembler Is Nothing Then
                mAssembler = New ModelAssemblers.WorkflowAssembler()
            End If
            Return mAssembler
        End Get
    End Property

    Private _mWorkflowInfoFieldAssembler As ModelAssemblers.WorkflowInfoFieldAssembler
    ''' <summary>
    ''' Lazily built assembler for workflow info fields, kept beside the workflow assembler.
    ''' </summary>
    Public ReadOnly Property WorkflowInfoFieldAssembler As ModelAssemblers.WorkflowInfoFieldAssembler
        Get
            If _mWorkflowInfoFieldAssembler Is Nothing Then
                _mWorkflowInfoFieldAssembler = New ModelAssemblers.WorkflowInfoFieldAssembler()
            End If
            Return _mWorkflowInfoFieldAssembler
        End Get
    End Property

#End Region
    Private mHistoryManager As History.HistoryManager
    Private ReadOnly Property HistoryManagerObject As History.HistoryManager
        Get
            If mHistoryManager Is Nothing Then
                ' The history manager receives the same Session, so its work shares this object's
                ' context.
                mHistoryManager = New History.HistoryManager(Session)
            End If
            Return mHistoryManager
        End Get
    End Property

    Private mLifeCycle As LifeCycle.LifeCycle
    ''' <summary>
    ''' GetLazy uses it to load status transitions and lifecycle statuses for the workflow's
    ''' lifecycle version.
    ''' </summary>
    Private ReadOnly Property LifeCycle As LifeCycle.LifeCycle
        Get
            If mLifeCycle Is Nothing Then
                mLifeCycle = New LifeCycle.LifeCycle(Session)
            End If
            Return mLifeCycle
        End Get
    End Property

    Private mDynamicQuery As Common.DynamicQueryHelper
    ''' <summary>
    ''' GetHeaders and GetCount run their paged, filtered queries through this helper.
    ''' </summary>
    Private ReadOnly Property DynamicQueryHelper As Common.DynamicQueryHelper
        Get
            If mDynamicQuery Is Nothing Then
                mDynamicQuery = New Common.DynamicQueryHelper(Session)
            End If
            Return mDynamicQuery
        End Get
    End Property

    Private mWorksheet As Worksheet.Worksheet
    ''' <summary>
    ''' CreateFullWorkflow uses it to find free sample-sheet rows and assign the attached samples.
    ''' </summary>
    Private ReadOnly Property Worksheet As Worksheet.Worksheet
        Get
            If mWorksheet Is Nothing Then
                mWorksheet = New Worksheet.Worksheet(Session)
            End If
            Return mWorksheet
        End Get
    End Property


    Private mWorkflowInfoCards As WorkflowInfoCard
    ''' <summary>
    ''' Info card work goes through this helper: filling value lists in GetHeaders, loading cards,
    ''' creating them on insert and updating them in Update.
    ''' </summary>
    Private ReadOnly Property WorkflowInfoCards As WorkflowInfoCard
        Get
            If mWorkflowInfoCards Is Nothing Then
                mWorkflowInfoCards = New WorkflowInfoCard(Session)
            End If
            Return mWorkflowInfoCards
        End Get
    End Property


    Private mWorkflowInfoFields As WorkflowInfoField
    Private ReadOnly Property WorkflowInfoFields As WorkflowInfoField
        Get
            If mWorkflowInfoFields Is Nothing Then
                mWorkflowInfoFields = New WorkflowInfoField(Session)
            End If
            Return mWorkflowInfoFields
        End Get
    End Property

    Private mWorkflowAttributes As WorkflowAttributes
    ''' <summary>
    ''' Overridable, so a derived class can supply its own WorkflowAttributes. GetFull, Update and
    ''' CreateWorkflowDetails all go through this property rather than the field.
    ''' </summary>
    Friend Overridable ReadOnly Property Attributes As WorkflowAttributes
        Get
            If mWorkflowAttributes Is Nothing Then
                mWorkflowAttributes = New WorkflowAttributes(Session)
            End If
            Return mWorkflowAttributes
        End Get
    End Property

    Private mWorkflowAccessRights As WorkflowAccessRights
    Private ReadOnly Property AccessRights As WorkflowAccessRights
        Get
            If mWorkflowAccessRights Is Nothing Then
                mWorkflowAccessRights = New WorkflowAccessRights(Session)
            End If
            Return mWorkflowAccessRights
        End Get
    End Property


    Private mTimeZone As Timezone.TimeZone
    ''' <summary>
    ''' Supplies the client-time-zone current time. It stamps creation dates, the generated workflow
    ''' code and step completion dates.
    ''' </summary>
    Private ReadOnly Property TimeZone As Timezone.TimeZone
        Get
            If mTimeZone Is Nothing Then
                mTimeZone = New Timezone.TimeZone(Session)
            End If
            Return mTimeZone
        End Get
    End Property

    Private mStatusModifier As Common.StatusModifier
    Private ReadOnly Property StatusModifierProperty As Common.StatusModifier
        Get
            If mStatusModifier Is Nothing Then
                mStatusModifier = New Common.StatusModifier(Session)
            End If
            Return mStatusModifier
        End Get
    End Property

    Private mHistory As History.History
    ''' <summary>
    ''' Public lazy access to the history object, created with this object's Session.
    ''' </summary>
    Public ReadOnly Property HistoryObject As History.History
        Get
            If mHistory Is Nothing Then
                mHistory = New History.History(Session)
            End If
            Return mHistory
        End Get
    End Property


#End Region

#Region "Constructor"
    ''' <summary>
    ''' Resets most backing fields to Nothing, so each helper is built on first use against
    ''' aSession. Fields not listed here also start as Nothing, as new object fields do.
    ''' </summary>
    Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
        mAssembler = Nothing
        _mWorkflowInfoFieldAssembler = Nothing
        mStatusModifier = Nothing
        mWorksheet = Nothing
        mWorkflowInfoCards = Nothing
        mWorkflowInfoFields = Nothing
        mWorkflowAttributes = Nothing
        mWorkflowAccessRights = Nothing
    End Sub
#End Region

#Region "Read methods"
    ''' <summary>
    ''' The row is looked up by key and passed to the private overload. That overload throws the
    ''' translated WorkflowNotFound error when the lookup gives Nothing.
    ''' </summary>
    Public Function GetHeader(ByVal aId As Decimal) As WorkflowHeaderDTO Implements IWorkflow.GetHeader
        Dim lRndvWf As RndvWf = Session.Context.RndvWf.FindFast(Session.Context, aId)
        Return GetHeader(lRndvWf)
    End Function

    ''' <summary>
    ''' The base projection is RndvWf_FullDto, extended with only the attribute and info field
    ''' columns the layout names. The query is filtered, ordered, skipped and taken by
    ''' DynamicQueryHelper, optionally with a total count.
    ''' </summary>
    Public Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO),
                                       ByVal aLayoutFields As List(Of String), aOrderBy As String, ByVal aSkip As Integer,
                                       ByVal aTake As Integer,
                                       Optional ByVal aIncludeCount As Boolean = False,
                                       Optional workspaceIds As List(Of Decimal) = Nothing,
                                       Optional aFilterExpression As String = Nothing) As ODataWrapper(Of WorkflowFullDTO) Implements IWorkflow.GetHeaders
        Dim lRequestMapping As Expression(Of Func(Of RndvWf, WorkflowFullDTO)) =
                ModelAssemblers.WorkflowAssembler.RndvWf_FullDto
        ' Workspace ids replace the caller's filters completely. The passed list is cleared in
        ' place, so the caller sees the change, and the free filter expression is dropped. One
        ' UNIQUE_ID equality filter with Logic OR is then added per id. For example, ids 5 and 9
        ' add UNIQUE_ID = 5 and UNIQUE_ID = 9, both marked OR.
        If workspaceIds IsNot Nothing AndAlso workspaceIds.Count > 0 Then
            aTaskFilters.Clear()
            aFilterExpression = Nothing

            For Each lWorkspaceId As Decimal In workspaceIds
                Dim filterDto As TaskFilterDTO = New TaskFilterDTO() With
                    {.TaskId = 0,
                     .ColumnID = Utils.GetPropertyName(Function(x As RndvWf) x.UNIQUE_ID),
                     .ColumnType = GetType(RndvWf).Name,
                     .Operator = "=",
                     .Logic = "OR",
                     .Value = lWorkspaceId.ToString(),
                     .Field = Nothing,
                     .ValueType = Nothing}
                aTaskFilters.Add(filterDto)
            Next
        End If

        ' Map additional fields
        Dim helperResult = Global.RnD.BusinessLayer.EF.Layout.LayoutHelpers.AdditionalMappingFields(aLayoutFields)
        ' requestMapping is passed ByRef, and each helper merges its own projection into it. With
        ' no ids in the layout, the base mapping stays unchanged.
        MapAttributesFromLayout(helperResult.AttributeIds, lRequestMapping)
        MapInfoFieldsFromLayout(helperResult.InfoFieldIds, lRequestMapping)

        ' Combines the structured task filters with the optional free-text filter expression into
        ' one filter object for the query helper.
        Dim filter As Task.Expression.Expression = New Task.Expression.Expression(aTaskFilters, aFilterExpression)

        ' aSkip and aTake page the result. aIncludeCount asks the wrapper to carry a total count
        ' as well.
        Dim lWorkflows As ODataWrapper(Of WorkflowFullDTO) =
                DynamicQueryHelper.GetHeaders(Of RndvWf, WorkflowFullDTO) _
                (filter, lRequestMapping,
                 aOrderBy, aSkip, aTake, Nothing, aIncludeCount, Nothing)

        ' After the page is loaded, each row's info fields get their value lists filled. Rows
        ' whose layout requested no info fields have InfoFields Nothing and are skipped.
        For Each lWorkflow As WorkflowFullDTO In lWorkflows.value
            If lWorkflow.InfoFields IsNot Nothing Then WorkflowInfoCards.FillValueList(lWorkflow.InfoFields.ToList)
        Next

        Return lWorkflows
    End Function

    ''' <summary>
    ''' Relies on GetHeader, so an unknown id throws WorkflowNotFound. Access rights and attributes
    ''' are loaded, but InfoCards is set to an empty list; cards come from GetWorkflowInfoCards or
    ''' the lazy variants.
    ''' </summary>
    Public Function GetFull(ByVal aId As Decimal) As WorkflowFullDTO Implements IWorkflow.GetFull
        Dim lWorkflow = GetHeader(aId)
        Dim lFullWf = Assembler.Map(lWorkflow)

        lFullWf.AccessRights = AccessRights.GetHeaders(lWorkflow.ID.Value).ToList
        lFullWf.Attributes = Attributes.GetHeaders(lWorkflow.ID)
        lFullWf.InfoCards = New List(Of InfoCardFullDTO)

        Return lFullWf
    End Function

    Public Function GetWorkflowInfoCards(ByVal aId As Decimal) As IQueryable(Of InfoCardFullDTO) Implements IWorkflow.GetWorkflowInfoCards
        ' Returns the helper's query for the workflow's info cards. As an IQueryable it runs only
        ' when enumerated.
        Return WorkflowInfoCards.GetAll(aId)
    End Function

    Public Function GetWorkflowInfoCardsLazy(ByVal aId As Decimal) As IQueryable(Of InfoCardFullDTO) Implements IWorkflow.GetWorkflowInfoCardsLazy
        Return WorkflowInfoCards.GetLazy(aId)
    End Function

    Public Function GetWorkflowInfoFieldsLazy(ByVal aId As Decimal, ByVal aInfoCardNodeNumber As Decimal) _
        As IQueryable(Of InfoFieldFullDTO) Implements IWorkflow.GetWorkflowInfoFieldsLazy
        ' Loads the info fields of one info card node of the workflow through the info field
        ' helper.
        Return WorkflowInfoFields.GetLazy(aId, aInfoCardNodeNumber, True)
    End Function

    Friend Function GetMandatoryInfoFields(ByVal aWorkflow As WorkflowFullDTO) _
        As IEnumerable(Of InfoFieldFullDTO) Implements IWorkflow.GetMandatoryInfoFields
        ' Flattens the fields of every info card and keeps those whose IsMandatory is Yes. Only
        ' the field is selected, not the card. The result is an empty list when InfoCards is
        ' Nothing or no field is mandatory.
        Dim retVal As New List(Of InfoFieldFullDTO)

        If HasMandatoryInfoFields(aWorkflow) AndAlso aWorkflow.InfoCards IsNot Nothing Then
            retVal = aWorkflow.InfoCards _
                .SelectMany(Function(lIc) lIc.InfoFields, Function(lIc, lIi) New With {.lIc = lIc, .lIi = lIi}).Where _
                (Function(a) a.lIi.IsMandatory = ThreeState.Yes).Select(Function(a) a.lIi).ToList
        End If
        Return retVal
    End Function


    ''' <summary>
    ''' Finds the workflow info card whose STEP_SS equals the workflow's current SS and stamps its
    ''' EXEC_END_DATE with the client-time-zone now. The workflow row must exist, since its SS is
    ''' read inside the query.
    ''' </summary>
    Public Sub CompleteStep(aWorkflowId As Decimal) Implements IWorkflow.CompleteStep
        Dim lRndvWf As RndvWf = Session.Context.RndvWf.FindFast(Session.Context, aWorkflowId)
        Dim lRndvWfIc = Session.Context.RndvWfIc.FirstOrDefault(Function(s) s.WF = aWorkflowId AndAlso s.STEP_SS.HasValue AndAlso
                                                                            s.STEP_SS.Value = lRndvWf.SS.Value)
        If lRndvWfIc IsNot Nothing Then
            lRndvWfIc.EXEC_END_DATE = TimeZone.ClientTimeZoneNow
            ' The end date is saved before the history event. When no card matches, nothing is
            ' saved, but the Complete event is still logged.
            Session.Context.SaveChanges
        End If
        'Log History
        InsertEvent(lRndvWf, EventType.Complete)
    End Sub

#End Region

#Region "Update Methods"
    ''' <summary>
    ''' Order matters here. UpdateStandardProperties runs Validate first, so an unauthorized caller
    ''' gets a BusinessException before attributes, info cards or access rights change. Info cards
    ''' are updated only when the new DTO carries at least one, and aOldWorkflow.InfoCards must then
    ''' be non-Nothing for ToList.
    ''' </summary>
    Public Sub Update(aNewWorkflow As WorkflowFullDTO,
                      aOldWorkflow As WorkflowFullDTO) Implements IWorkflow.Update
        UpdateStandardProperties(aNewWorkflow, aOldWorkflow)
        Attributes.UpdateAttributes(aNewWorkflow, aOldWorkflow)
        If aNewWorkflow.InfoCards IsNot Nothing AndAlso aNewWorkflow.InfoCards.Any Then
            WorkflowInfoCards.UpdateInfoCards(
                aNewWorkflow.InfoCards.ToList, aOldWorkflow.InfoCards.ToList, aNewWorkflow.ID, aNewWorkflow)
        End If
        AccessRights.UpdateAccessRights(aNewWorkflow, aOldWorkflow)
    End Sub

    Public Sub UpdateStandardProperties(aNewWorkflow As WorkflowFullDTO,
                                        aOldWorkflow As WorkflowFullDTO) _
        Implements IWorkflow.UpdateStandardProperties
        Validate(aNewWorkflow, aOldWorkflow)

        ' Compares the two whole DTOs with the comparer set up for WorkflowFullDTO. UpdateWorkflow
        ' runs only when at least one difference is reported, so an unchanged header writes
        ' nothing. Which members count as differences depends on that comparer's configuration.
        If CompareObjectsUtils.GetObjectComparer(GetType(WorkflowFullDTO)).Compare(aNewWorkflow, aOldWorkflow).Differences.Any Then
            UpdateWorkflow(aNewWorkflow)
        End If
    End Sub

#End Region

#Region "GET Properties"
    Public Function GetWorkflows() As IEnumerable(Of WorkflowHeaderDTO) Implements IWorkflow.GetWorkflows
        ' Projects every RndvWf row through the header expression and materializes them in one
        ' query. No filter or paging is applied.
        Return Session.Context.RndvWf.Select(ModelAssemblers.WorkflowAssembler.RndvWf_HeaderDto).ToList.AsEnumerable()
    End Function

    Public Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String,
                                     ByVal aScannedElements As Decimal(), Optional aFilterExpression As String = Nothing) _
        As Int32 Implements IWorkflow.GetCount

        ' Stays unset when no scanned ids are passed, and is then handed on as is.
        Dim lExpression As Expression(Of Func(Of RndvWf, Boolean))

        Dim lFindSingleElement As New Common.DynamicQueryHelper.FindSingleElementById(Of RndvWf, Decimal) _
            (AddressOf FindSingleElementByIdImplementation)

        ' Scanned ids become a predicate through GetScanningExpression. That call is given
        ' FindSingleElementByIdImplementation to turn each id into a WF match, and the predicate
        ' is counted together with the task filters and the filter expression.
        If aScannedElements IsNot Nothing Then
            lExpression = Common.DynamicQueryHelper.GetScanningExpression(aScannedElements, lFindSingleElement)
        End If

        Return DynamicQueryHelper.GetCount(Of RndvWf, WorkflowHeaderDTO) _
            (aTaskFilters, ModelAssemblers.WorkflowAssembler.RndvWf_HeaderDto, aOrderBy, lExpression, aFilterExpression, Nothing)
    End Function

    Public Function GetLazy(ByVal aId As Decimal) As WorkflowFullDTO Implements IWorkflow.GetLazy
        ' AutoMapper copies the header into a full DTO. GetHeader throws for an unknown id rather
        ' than returning Nothing.
        Dim lWf = Mapper.Map(Of WorkflowHeaderDTO, WorkflowFullDTO)(GetHeader(aId))
        If lWf IsNot Nothing Then
            ' The attribute, info card and access right collections are set to empty lists, not
            ' loaded. Only lifecycle data is filled. LifeCycle and LifeCycleVersion must have
            ' values.
            lWf.Attributes = New List(Of AttributeDTO)
            lWf.InfoCards = New List(Of InfoCardFullDTO)
            lWf.AccessRights = New List(Of AccessRightDTO)
            lWf.StatusTransitions =
                LifeCycle.GetStatusTransitions(lWf.LifeCycle.Value, lWf.LifeCycleVersion.Value).ToList
            ' Statuses are looked up for the ids GetStatusIds gathers from the transitions and
            ' from the lifecycle version's own status rows.
            lWf.Statuses =
                LifeCycle.GetLifeCycleStatuses(lWf.LifeCycle.Value, lWf.LifeCycleVersion.Value,
                                               GetStatusIds(lWf.LifeCycle.Value, lWf.LifeCycleVersion.Value,
                                                            lWf.StatusTransitions))
        End If
        Return lWf
    End Function

    Public Function GetUniqueId(ByVal aWorkflowId As Decimal) As Decimal Implements IWorkflow.GetUniqueId
        ' Matches on WF and returns the row's UNIQUE_ID, the same column GetHeaders filters on for
        ' workspace ids.
        Return Session.Context.RndvWf.FirstOrDefault(Function(x) x.WF = aWorkflowId).UNIQUE_ID
    End Function

#End Region

#Region "Create"
    Public Function Create(aCreationObject As CreateWorkflowDTO) As WorkflowFullDTO _
        Implements IWorkflow.Create

        ' The active template version is resolved first, so an unknown or inactive template throws
        ' before an id is drawn. The new WF id comes from the RndvWf sequence.
        Dim lTemplate = GetValidatedTemplate(aCreationObject.WorkflowTemplate)
        Log.InfoFormat("Creating workflow with template: {0}", aCreationObject.WorkflowTemplate)
        Dim lParams = New Stubs.InitializerStub() With {.Template = lTemplate.WF_TP,
                                                        .TemplateVersion = lTemplate.WF_TP_VERSION,
                                                        .WorkflowId =
                                                            SequenceGenerator.GetSequence(Of RndvWf) _
                                                            ()}

        Return CreateFullWorkflow(lParams, lTemplate, aCreationObject)
    End Function

#End Region

#Region "Private Functions"
#Region "Get"
    ''' <summary>
    ''' Returns nothing; a refused authorization surfaces only as a BusinessException carrying the
    ''' authorizer's message. aNewWorkflow.ID must have a value.
    ''' </summary>
    Private Sub Validate(aNewWorkflow As WorkflowFullDTO,
                         aOldWorkflow As WorkflowFullDTO)
        ' The authorizer finds the stored row by the workflow id and judges its access right,
        ' AllowModify and status; the stub's other values are overwritten with the stored ones.
        Dim lWorkflow As New Stubs.WorkflowStub With
                {.WorkflowTemplateId = aNewWorkflow.WorkflowTemplate,
                 .WorkflowTemplateVersion = aNewWorkflow.WorkflowTemplateVersion, .WorkflowId = aNewWorkflow.ID.Value,
                .AllowModify = aNewWorkflow.AllowModify,
                 .LifeCycle = aNewWorkflow.LifeCycle, .LifeCycleVersion = aNewWorkflow.LifeCycleVersion,
                 .Status = aNewWorkflow.Status}

        Dim lRndvWf As RndvWf = Session.Context.RndvWf.FindFast(Session.Context, aNewWorkflow.ID)
        Dim lAuthorize As ObjectAuthorization = Session.Authorizer.GetWorkflowAuthorization(lWorkflow)

        If Not lAuthorize.IsAuthorized Then
            Throw New BusinessException(lAuthorize.AuthorizationResultMessage)
        End If
    End Sub


    Private Function GetValidatedTemplate(ByVal aTemplate As Decimal) As RndvWfTp
        ' Takes WF_TP_VERSION from the first active row for the template, with no ordering
        ' applied. When no active row matches, FirstOrDefault yields the default, which the 0 test
        ' treats as not found and reports as FrameWithContextNotActive.
        Dim lVersion = (From t In Session.Context.RndvWfTp Where t.WF_TP = aTemplate AndAlso t.ACTIVE = NullableBool.True Select t.WF_TP_VERSION).FirstOrDefault()
        If lVersion = 0 Then Throw New BusinessException(GetTranslatedException("FrameWithContextNotActive"))
        ' The template entity is then fetched by its composite key of id and the version just
        ' found.
        Return Session.Context.RndvWfTp.FindFast(Session.Context, aTemplate, lVersion)
    End Function

    Private Function GetHeader(ByVal aRndvWf As RndvWf) As WorkflowHeaderDTO
        ' Turns a failed lookup into the translated WorkflowNotFound error, so callers never
        ' receive a Nothing header.
        If aRndvWf Is Nothing Then Throw New BusinessException(GetTranslatedException("WorkflowNotFound"))

        Dim lWorkflow As WorkflowHeaderDTO = New WorkflowHeaderDTO
        ' The freshly created DTO is replaced by the assembler's result. The name loader then
        ' fills the user and audit name fields on that returned object.
        lWorkflow = Assembler.Map(aRndvWf)

        ' Set UserName, DefaultSS, CreatedByName, LastChangeByName
        Dim lNameLoader As New Common.UserNameLoader(Session)
        lNameLoader.Load(lWorkflow)

        Return lWorkflow
    End Function

    ''' <summary>
    ''' Shared, so it can serve as the FindSingleElementById delegate in GetCount. For id 42 it
    ''' returns the predicate x.WF = 42, which stays an expression tree the query provider can
    ''' translate.
    ''' </summary>
    Friend Shared Function FindSingleElementByIdImplementation(ByVal aScannedElement As Decimal) _
        As Expression(Of Func(Of RndvWf, Boolean))
        Return Function(x) x.WF = aScannedElement
    End Function

    ''' <summary>
    ''' Builds a projection that sets only Attributes and merges it into requestMapping with
    ''' CombineExpressions. The ByRef parameter replaces the caller's expression. attributeIds is
    ''' captured by the expression, so its Contains becomes part of the translated query.
    ''' </summary>
    Private Sub MapAttributesFromLayout(ByVal attributeIds As ICollection(Of Decimal),
                                        ByRef requestMapping As _
                                            Expression(Of Func(Of RndvWf, WorkflowFullDTO)))

        If attributeIds.Count > 0 Then
            ' The CType lets the navigation collection be queried with Enumerable operators inside
            ' the expression. Attributes are filtered to the layout ids and ordered by VALUE. When
            ' RndvAu is Nothing, fixed defaults fill the definition fields: protected Yes, single
            ' valued True, stored "0", run mode "H".
            Dim attributesMapping As Expression(Of Func(Of RndvWf, WorkflowFullDTO)) =
                Function(aSource As RndvWf) New WorkflowFullDTO With
                    {.Attributes = CType(aSource.RndvWfAu, IEnumerable(Of RndvWfAu)) _
                        .Where(Function(au As RndvWfAu) attributeIds.Contains(au.AU)) _
                        .OrderBy(Function(au) au.VALUE) _
                        .Select(Function(au As RndvWfAu) New AttributeDTO With
                        {.ParentId = aSource.WF,
                         .ID = au.AU,
                         .ObjectVersion = au.AU_VERSION,
                         .Value = au.VALUE,
                         .Description = If(au.RndvAu Is Nothing, Nothing, au.RndvAu.DESCRIPTION),
                         .IsProtected = If(au.RndvAu Is Nothing, ThreeState.Yes, au.RndvAu.IS_PROTECTED),
                         .IsSingleValued = If(au.RndvAu Is Nothing, NullableBool.True, au.RndvAu.SINGLE_VALUED),
                         .AllowsNewValues = If(au.RndvAu Is Nothing, NullableBool.Null, au.RndvAu.NEW_VAL_ALLOWED),
                         .IsStoredInDb = If(au.RndvAu Is Nothing, "0", au.RndvAu.STORE_DB),
                         .ValueListType = If(au.RndvAu Is Nothing, ValueListType.None, au.RndvAu.VALUE_LIST_TP),
                         .RunMode = If(au.RndvAu Is Nothing, "H", au.RndvAu.RUN_MODE),
                         .Service = If(au.RndvAu Is Nothing, Nothing, au.RndvAu.SERVICE),
                         .CfValue = If(au.RndvAu Is Nothing, Nothing, au.RndvAu.CF_VALUE),
                         .Sequence = au.AUSEQ,
                         .ShortDescription = au.RndvAu.SHORT_DESC})}
            requestMapping = RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(requestMapping, attributesMapping)
        End If
    End Sub

    Private Sub MapInfoFieldsFromLayout(ByVal infoFieldIds As ICollection(Of Decimal),
                                        ByRef requestMapping As _
                                            Expression(Of Func(Of RndvWf, WorkflowFullDTO)))
        ' Mirrors the attribute mapping for info fields: filtered on II, ordered by IIVALUE and
        ' merged into requestMapping. GetHeaders later passes the resulting InfoFields to
        ' FillValueList.
        If infoFieldIds.Count > 0 Then
            Dim infoFieldsMapping As Expression(Of Func(Of RndvWf, WorkflowFullDTO)) =
                Function(aSource As RndvWf) New WorkflowFullDTO With
                    {.InfoFields = CType(aSource.RndvWfIi, IEnumerable(Of RndvWfIi)) _
                        .Where(Function(ie As RndvWfIi) infoFieldIds.Contains(ie.II)) _
                        .OrderBy(Function(ie) ie.IIVALUE) _
                        .Select(Function(ie As RndvWfIi) New InfoFieldDTO With
                        {.ParentId = aSource.WF,
                         .ID = ie.II,
                         .ObjectVersion = ie.IE_VERSION,
                         .ShortDescription = ie.II_SHORT_DESC,
                         .IsProtected = ie.IS_PROTECTED,
                         .DisplayType = ie.DSP_TP,
                         .InfoFieldValue = ie.IIVALUE,
                         .InfoFieldValueF = ie.IIVALUEF,
                         .LookUpPtr = ie.RndvIe.LOOK_UP_PTR_IE,
                         .Format = ie.RndvIe.FORMAT,
                         .InfoFieldNodeNumber = ie.IINODE,
                         .InfoCardNodeNumber = ie.ICNODE,
                         .InfoCard = ie.IC,
                         .Identifier = ie.IDENTIFIER,
                         .CalculationFormula = ie.CALC_FORMULA,
                         .PostAction = ie.RndvIe.POSTACTION_CF,
                         .ValidationCF = ie.RndvIe.VALID_CF,
                         .SqlValue = ie.RndvIe.RndvIeSql.SQLTEXT})}

            requestMapping = RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(requestMapping, infoFieldsMapping)
        End If
    End Sub

#End Region

#Region "Create"

    ''' <summary>
    ''' Steps run in this order. The row is built and enriched, a WorkflowCreated event is recorded,
    ''' and the row is added to the context. Then details are created, samples are linked and
    ''' samples are placed into sheet rows.
    ''' </summary>
    Private Function CreateFullWorkflow(ByVal aParams As Stubs.InitializerStub, ByVal aTemplate As RndvWfTp,
                                        aCreationObject As CreateWorkflowDTO) _
        As WorkflowFullDTO
        Dim lWorkflowFull As New WorkflowFullDTO
        Dim lRndvWf As RndvWf = GetWorkflowRecord(aParams, aTemplate)
        ' SingleOrDefault throws if more than one active row exists for the lifecycle. With none,
        ' RndvLc is left as GetWorkflowRecord set it.
        Dim lRndvLc = Session.Context.RndvLc.Where(Function(lLc) lLc.LC = lRndvWf.LC AndAlso
                                                                 lLc.ACTIVE = NullableBool.True).SingleOrDefault()
        If lRndvLc IsNot Nothing Then lRndvWf.RndvLc = lRndvLc
        lRndvWf.RndvWfTp = aTemplate

        Dim lWorkflowCodeGenerator = New WorkflowCodeGenerator(Session)
        ' The workflow code is generated against the client-time-zone current time.
        lRndvWf.WF_VALUE = lWorkflowCodeGenerator.Generate(lWorkflowFull, TimeZone.ClientTimeZoneNow)
        lRndvWf.WF_TP_SHORT_DESC = lRndvWf.RndvWfTp.SHORT_DESC
        lRndvWf.DESCRIPTION = lRndvWf.RndvWfTp.DESCRIPTION
        ' Execution starts at the creation date set in GetWorkflowRecord.
        lRndvWf.EXEC_START_DATE = lRndvWf.CREATION_DATE
        ' Two mapping steps run here: the entity maps to a header DTO, and the header maps to a
        ' full DTO. The result reflects the row before it is added.
        lWorkflowFull = Assembler.Map(Assembler.Map(lRndvWf))
        ' Copied into the initializer stub so the info card initialization in
        ' CreateWorkflowDetails receives the workflow's short description.
        aParams.ShortDescription = lWorkflowFull.ShortDescription
        'Log History
        InsertEvent(lRndvWf, EventType.WorkflowCreated, New CustomKeyValuePair(Of String, Object)("WF_TP_VERSION", lRndvWf.WF_TP_VERSION))
        ' WHAT is set after the history event, so it takes the But704 description when the row is
        ' added.
        lRndvWf.WHAT = What.But704.GetDescription()
        Session.Context.RndvWf.AddFast(Session.Context, lRndvWf)
        ' The creating user receives Write access, and the DTO carries the default access rights.
        lWorkflowFull.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
        lWorkflowFull.AccessRights = AccessRights.GetDefaultAccessRights().ToList

        ' Attributes and info cards are created only after the workflow row has been added.
        lWorkflowFull = CreateWorkflowDetails(lRndvWf, lWorkflowFull, aParams)
        Dim lSamplesToAttach As New List(Of Decimal)
        ' A positive Request takes precedence: every sample of that request is linked, and Samples
        ' is ignored. Otherwise the given sample ids are linked. Each RndvWfSc link is added
        ' before SetSampleAssignAudit looks it up by key.
        If aCreationObject.Request > 0 Then
            For Each lSc In Session.Context.RndvRqSc.Where(Function(r) r.RQ = aCreationObject.Request).[Select](Function(s) s.SC).ToList()
                Session.Context.RndvWfSc.AddFast(Session.Context, New RndvWfSc() With {.WF = lRndvWf.WF, .SC = lSc})
                SetSampleAssignAudit(lRndvWf.WF, lSc)
                lSamplesToAttach.Add(lSc)
            Next
        ElseIf aCreationObject.Samples IsNot Nothing Then
            For Each lSc In aCreationObject.Samples
                Session.Context.RndvWfSc.AddFast(Session.Context, New RndvWfSc() With {.WF = lRndvWf.WF, .SC = lSc})
                SetSampleAssignAudit(lRndvWf.WF, lSc)
                lSamplesToAttach.Add(lSc)
            Next
        End If

        'Assign the attached samples to the free rows of the referenced sample sheets
        Dim lSampleFieldIDs = lWorkflowFull.InfoCards _
            .SelectMany(Function(i) i.InfoFields) _
            .Where(Function(i) i.DisplayType = DisplayType.ObjectSelect _
                               AndAlso i.ReferencedObjectType = ObjectType.SAMPLE_SHEET _
                               AndAlso Not String.IsNullOrEmpty(i.ReferencedObject)) _
            .[Select](Function(i) Decimal.Parse(i.ReferencedObject)) _
            .Distinct() _
            .ToList()
        ' Samples are placed one per free row, in ascending row id order, for each referenced
        ' sheet. Free rows are re-read before every sample, so the list reflects the previous
        ' assignment. For example, free rows 7 and 3 with samples A, B and C give A to 3 and B to
        ' 7. No rows are then left, so Exit For leaves that sheet without placing C.
        For Each lSheetFieldID As Decimal In lSampleFieldIDs
            For Each lSampleID As Decimal In lSamplesToAttach
                Dim lSmpVarIDs As List(Of Decimal)
                lSmpVarIDs = Worksheet _
                    .GetWorksheetFreeRows(lSheetFieldID) _
                    .Distinct() _
                    .OrderBy(Function(i) i) _
                    .ToList()
                If Not lSmpVarIDs.Any Then Exit For

                Worksheet.AssignSample(lSheetFieldID, lSmpVarIDs.First(), lSampleID)
            Next
        Next

        ' The mapped ID is passed to CheckNullable before the DTO is returned.
        Utils.CheckNullable(lWorkflowFull.ID)

        Return lWorkflowFull
    End Function

    ''' <summary>
    ''' The link row for (workflow, sample) and the sample row must both be findable. WHAT is set to
    ''' the But712 description, and the sample's SC_VALUE is passed as a parameter for the audit
    ''' description text.
    ''' </summary>
    Private Sub SetSampleAssignAudit(aRndvWfId As Decimal, aSampleId As Decimal)
        Dim lParams As New Dictionary(Of String, Object)
        Dim lRndvWfSc = Session.Context.RndvWfSc.FindFast(Session.Context, aRndvWfId, aSampleId)
        Dim lSample = Session.Context.RndvSc.FindFast(Session.Context, aSampleId)

        lRndvWfSc.WHAT = What.But712.GetDescription()
        lParams = New Dictionary(Of String, Object)()
        lParams.Add("SC_VALUE", lSample.SC_VALUE)
        lRndvWfSc.SetAuditWhatDescription(lRndvWfSc.WHAT, Session,
                                              Nothing, lParams)

    End Sub

    Private Function CreateWorkflowDetails(ByVal aWorkflow As RndvWf,
                                           ByVal aWorkflowDTO As WorkflowFullDTO,
                                           ByVal aParams As Stubs.InitializerStub) _
        As WorkflowFullDTO
        ' Attributes are added from the template attached to the row. Info card stubs are
        ' initialized in Insert mode and then created, and the DTO receives the created cards.
        aWorkflowDTO.Attributes = Attributes.AddAttributes(aWorkflow, aWorkflow.RndvWfTp)
        Dim lInfoCardStubs = WorkflowInfoCards.InitializeDetails(aParams, ModifyFlag.Insert, Nothing)
        aWorkflowDTO.InfoCards = WorkflowInfoCards.CreateDetails(lInfoCardStubs).AsQueryable()
        Return aWorkflowDTO
    End Function

    ''' <summary>
    ''' Template, TemplateVersion and WorkflowId must all have values, because .Value is read. The
    ''' creator is the session user, and the lifecycle comes from the template's WF_LC.
    ''' </summary>
    Private Function GetWorkflowRecord(ByVal aParams As Stubs.InitializerStub, ByVal aTemplate As RndvWfTp) As RndvWf
        Dim lRndvWf As New RndvWf
        Dim lDate = TimeZone.ClientTimeZoneNow
        With aParams

            lRndvWf.WF = aParams.WorkflowId.Value
            lRndvWf.WF_TP = aParams.Template.Value
            lRndvWf.WF_TP_VERSION = aParams.TemplateVersion.Value
            lRndvWf.CREATED_BY = Session.User.UserId
            lRndvWf.CREATION_DATE = lDate

            lRndvWf.LC = aTemplate.WF_LC
            ' Defaults are applied last because SetDefaultValues reads LC to find the lifecycle
            ' version.
            SetDefaultValues(lRndvWf)
        End With
        Return lRndvWf
    End Function

    ''' <summary>
    ''' LC must already be set, since the current lifecycle version for it is read from the session
    ''' cache. A new workflow starts inactive, with history logging on, modification allowed and the
    ''' fixed starting SS of 1000000.
    ''' </summary>
    Private Sub SetDefaultValues(ByVal aWorkflow As RndvWf)
        aWorkflow.LOG_HS = NullableBool.True
        Dim lVersion = Session.Cache.GetCurrentLifeCycleVersion(aWorkflow.LC, Session.Context)
        aWorkflow.LC_VERSION = lVersion
        aWorkflow.ACTIVE = False
        aWorkflow.SS = 1000000
        aWorkflow.ALLOW_MODIFY = AllowModify.Yes
    End Sub

    ''' <summary>
    ''' Shared and stateless. It returns False when InfoCards is Nothing, otherwise True if any
    ''' field of any card has IsMandatory Yes.
    ''' </summary>
    Private Shared Function HasMandatoryInfoFields(ByVal aWorkflow As WorkflowFullDTO) As Boolean
        Dim retVal As Boolean = False
        If aWorkflow.InfoCards Is Nothing Then
            Return retVal
        End If

        retVal = aWorkflow.InfoCards _
            .SelectMany(Function(lIc) lIc.InfoFields, Function(lIc, lIi) New With {.lIc = lIc, .lIi = lIi}).Where _
            (Function(a) a.lIi.IsMandatory = ThreeState.Yes).Any
        Return retVal
    End Function

#End Region

#Region "GET Properties"

    ''' <summary>
    ''' Collects distinct status ids in first-seen order. The list starts with 1000002, then adds
    ''' both ends of each transition, then every SS of the lifecycle version. For example,
    ''' transitions 1 to 2 and 2 to 3 with lifecycle statuses 3 and 4 give 1000002, 1, 2, 3, 4.
    ''' StatusFrom and StatusTo must have values.
    ''' </summary>
    Private Function GetStatusIds(ByVal aLifeCycleId As Decimal, ByVal aLifeCycleVersion As Decimal,
                                  ByVal aStatusTransitions As List(Of StatusTransitionDTO)) _
        As List(Of Decimal)
        Dim lStatusIds As List(Of Decimal) = New List(Of Decimal) From {1000002D}
        For Each lStatusTransition In aStatusTransitions
            If Not lStatusIds.Exists(Function(x) x = lStatusTransition.StatusFrom.Value) Then _
                lStatusIds.Add(lStatusTransition.StatusFrom.Value)
            If Not lStatusIds.Exists(Function(x) x = lStatusTransition.StatusTo.Value) Then _
                lStatusIds.Add(lStatusTransition.StatusTo.Value)
        Next

        For Each item As Decimal In (From s In Session.Context.RndvLcSs
                                     Where s.LC = aLifeCycleId AndAlso s.VERSION = aLifeCycleVersion
                                     Select s.SS)
            If Not lStatusIds.Exists(Function(x) x = item) Then lStatusIds.Add(item)
        Next
        Return lStatusIds
    End Function

#End Region

#Region "Update Method"

    ''' <summary>
    ''' An empty or whitespace Description is rejected with EmptyDescription. Otherwise the DTO is
    ''' mapped onto the tracked row and WHAT is set to the But727 description. No save happens here,
    ''' and a row that is not found is skipped without error.
    ''' </summary>
    Private Sub UpdateWorkflow(ByVal aNewWorkflow As WorkflowFullDTO)
        If String.IsNullOrEmpty(aNewWorkflow.Description) OrElse String.IsNullOrWhiteSpace(aNewWorkflow.Description) Then
            Throw New BusinessException(GetTranslatedException("EmptyDescription"))
        End If
        Dim lOldWorkflow As RndvWf = Session.Context.RndvWf.FindFast(Session.Context, aNewWorkflow.ID.Value)
        If lOldWorkflow IsNot Nothing Then
            Assembler.Map(aNewWorkflow, lOldWorkflow)
            lOldWorkflow.WHAT = What.But727.GetDescription()
        End If
    End Sub

#End Region
#End Region
End Class
End Namespace
