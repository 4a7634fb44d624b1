Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Settings
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SampleType
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Web.Http
Imports System.Web.Http.OData.Query
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces.Base

Namespace SampleType

    Public Class SampleTypes
        Inherits SessionObject
        Implements ISampleTypes

#Region "Constructors"

        ''' <summary>
        ''' Friend, so instances are only created inside this assembly, each with the session it
        ''' works on.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Instance methods"

#Region "Public Methods"

#Region "Get methods"

#Region "Get Headers"

        ''' <summary>
        ''' Gets the sample type headers
        ''' </summary>
        ''' <param name="aSampleTemplate">
        ''' id of the template sample type
        ''' </param>
        ''' <param name="aSampleTemplateVersion">
        ''' version of the template sample type
        ''' </param>
        ''' <returns></returns>
        ''' <remarks>
        ''' also adds the already existing scheduling information (planned samples)
        ''' </remarks>
        Public Function GetSampleHeaders(aSampleTemplate As Decimal?, aSampleTemplateVersion As Decimal?) As IQueryable(Of SampleTypeHeaderDTO) Implements ISampleTypes.GetSampleHeaders
            ' Looks up the sample template by id and version. A missing record means the caller's
            ' selection has since been deleted, so this fails with a business error rather than
            ' returning an empty list.
            Dim mRndvSt As SampleTypeRecord = Session.Context.RndvSt.FindFast(Session.Context, aSampleTemplate, aSampleTemplateVersion)

            'InconsistencyException if the currently selected sample type doesn't exist anymore in the database
            If mRndvSt Is Nothing Then Throw New BusinessException(BusinessError.NoObject)

            Dim mRndvStDTO As New List(Of SampleTypeHeaderDTO)
            'loop through the children not the template children to ensure to remove the deleted child (if any)
            For Each lUvst As RndvStSt In mRndvSt.ParentSampleTemplates
                Dim lvst As New SampleTypeHeaderDTO
                'create a navigable object since the child sample type could already be deleted and have a child different than the deleted one  
                Dim lNvSt As New NavigableRndvStSt(Me.Session, lUvst, True)
                'InconsistencyException if the referenced sample type don't exist anymore in the database
                If lNvSt.RndvStChild Is Nothing Then Throw New InconsistencyException(String.Format(GetTranslatedException("SampleTypeReferencedSampleType"), lUvst.ST_CHILD, lUvst.ST_CHILD_VERSION, lUvst.ST))
                'Skip current sampletype added another PRRT entry with a deleted child (inconsistency)
                If mRndvStDTO.Any(Function(x) x.ID.Value = lNvSt.RndvStChild.ST AndAlso x.ObjectVersion.Value = lNvSt.RndvStChild.VERSION) Then Continue For
                CustomMapper.Map(lNvSt.RndvStChild, lvst)

                'manage already existing scheduling (number of scheduled samples)
                If lUvst.NR_PLANNED_ST.HasValue Then
                    ' When the link has no planned count, PlannedSamples keeps whatever the mapper
                    ' set from the child record.
                    lvst.PlannedSamples = lUvst.NR_PLANNED_ST
                End If

                mRndvStDTO.Add(lvst)
            Next

            ' The list is already built in memory, so any further filtering, ordering or paging a
            ' caller applies runs in memory, not in the database.
            Return mRndvStDTO.AsQueryable
        End Function

        ''' <summary>
        ''' Gets headers of sample types 
        ''' </summary>
        ''' <param name="aRequestTemplate"></param>
        ''' <param name="aRequestTemplateVersion"></param>
        ''' <returns></returns>
        ''' <remarks>also adds the already existing scheduling information (planned samples)</remarks>
        Public Function GetHeaders(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?) As IQueryable(Of SampleTypeHeaderDTO) Implements ISampleTypes.GetHeaders
            Dim mRndvRT As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplate, aRequestTemplateVersion)

            If mRndvRT Is Nothing Then Throw New BusinessException(BusinessError.NoObject)

            Dim mRndvStDTO As New List(Of SampleTypeHeaderDTO)

            For Each lUvrtSt As RndvRtSt In mRndvRT.RndvRtSt
                'create a navigable object since the child sample type could already be deleted and have a child different than the deleted one  
                Dim lNvrtSt As NavigableRndvRtSt = New NavigableRndvRtSt(Me.Session, lUvrtSt, True)
                Dim lvrtst As SampleTypeHeaderDTO = Nothing

                ' With no resolved sample type, the header is built from any stored record with
                ' the same ST. Version, status and planned samples stay unset in that case.
                If lNvrtSt.RndvSt Is Nothing Then

                    ' This matches on ST only, with no ordering, so any stored version of that id
                    ' may supply the short description.
                    Dim mRndvSt As SampleTypeRecord = Session.Context.RndvSt.FirstOrDefault(Function(x) x.ST = lUvrtSt.ST)

                    'InconsistencyException if the Referenced Request Type don't exist anymore in the database
                    If mRndvSt Is Nothing Then Throw New InconsistencyException(String.Format(GetTranslatedException("SampleTypeReferencedRequestType"), lUvrtSt.ST, lUvrtSt.RT, lUvrtSt.VERSION))

                    lvrtst = New SampleTypeHeaderDTO With {
                        .ShortDescription = mRndvSt.SHORT_DESC,
                        .ID = mRndvSt.ST,
                        .Sequence = lUvrtSt.SEQ
                    }
                Else
                    lvrtst = New SampleTypeHeaderDTO With {
                        .ID = lNvrtSt.RndvSt.ST,
                        .ObjectVersion = lNvrtSt.RndvSt.VERSION,
                        .EffectiveFrom = lNvrtSt.RndvSt.EFFECTIVE_FROM,
                        .EffectiveTill = lNvrtSt.RndvSt.EFFECTIVE_TILL,
                        .Description = lNvrtSt.RndvSt.DESCRIPTION,
                        .ShortDescription = lNvrtSt.RndvSt.SHORT_DESC,
                        .IsTemplate = lNvrtSt.RndvSt.IS_TEMPLATE,
                        .ConfirmUserId = lNvrtSt.RndvSt.CONFIRM_USERID,
                        .ShelfLifeValue = lNvrtSt.RndvSt.SHELF_LIFE_VAL,
                        .ShelfLifeUnit = lNvrtSt.RndvSt.SHELF_LIFE_UNIT,
                        .FrequencyType = lNvrtSt.RndvSt.FREQ_TP,
                        .FrequencyValue = lNvrtSt.RndvSt.FREQ_VAL,
                        .FrequencyUnit = lNvrtSt.RndvSt.FREQ_UNIT,
                        .InvertFrequency = lNvrtSt.RndvSt.INVERT_FREQ,
                        .LastScheduled = lNvrtSt.RndvSt.LAST_SCHED,
                        .LastCount = lNvrtSt.RndvSt.LAST_CNT,
                        .LastValue = lNvrtSt.RndvSt.LAST_VAL,
                        .Priority = lNvrtSt.RndvSt.PRIORITY,
                        .LabelFormat = lNvrtSt.RndvSt.LABEL_FORMAT,
                        .DescriptionDocument = lNvrtSt.RndvSt.DESCR_DOC,
                        .DescriptionDocumentVersion = lNvrtSt.RndvSt.DESCR_DOC_VERSION,
                        .AllowAnyParameterProfile = lNvrtSt.RndvSt.ALLOW_ANY_PP,
                        .SampleCodeMask = lNvrtSt.RndvSt.SC_UC,
                        .SampleLifeCycleID = lNvrtSt.RndvSt.SC_LC,
                        .SampleLifeCycleVersion = lNvrtSt.RndvSt.SC_LC_VERSION,
                        .InheritAttribute = lNvrtSt.RndvSt.INHERIT_AU,
                        .InheritGroupKey = lNvrtSt.RndvSt.INHERIT_GK,
                        .SampleTypeClass = lNvrtSt.RndvSt.ST_CLASS,
                        .LogHistory = lNvrtSt.RndvSt.LOG_HS,
                        .StatusAllowModify = lNvrtSt.RndvSt.ALLOW_MODIFY,
                        .Active = lNvrtSt.RndvSt.ACTIVE,
                        .LifeCycle = lNvrtSt.RndvSt.LC,
                        .LifeCycleVersion = lNvrtSt.RndvSt.LC_VERSION,
                        .LifeCycleDescription = lNvrtSt.RndvSt.RndvLc?.DESCRIPTION
                    }

                    'planned samples can be overridden in the RequestTemplate
                    'use the modified value if present, otherwise get the original planned samples from the sample type
                    lvrtst.PlannedSamples = If(lUvrtSt.NR_PLANNED_SC IsNot Nothing, lUvrtSt.NR_PLANNED_SC, lNvrtSt.RndvSt.NR_PLANNED_SC)

                    ' Status and its description come from the request template, not from the
                    ' sample type, so every header in one call shares them.
                    lvrtst.Status = mRndvRT.SS
                    lvrtst.Sequence = lUvrtSt.SEQ
                    ' RndvSs can be Nothing, and then the description and style stay Nothing
                    ' instead of throwing.
                    lvrtst.StatusDescription = If(mRndvRT.RndvSs Is Nothing, Nothing, mRndvRT.RndvSs.DESCRIPTION)
                    lvrtst.StatusStyle1 = If(mRndvRT.RndvSs Is Nothing, Nothing, mRndvRT.RndvSs.SS_STYLE1)
                    lvrtst.ModifyReason = lNvrtSt.RndvSt.LAST_COMMENT
                    lvrtst.SampleTypeContext = lNvrtSt.RndvSt.CONTEXT
                End If

                ' One header is added per request template link. Unlike GetSampleHeaders,
                ' duplicates are not removed here.
                mRndvStDTO.Add(lvrtst)
            Next

            Return mRndvStDTO.AsQueryable
        End Function

#End Region

        ''' <summary>
        ''' Gets sample types and root/recursive attributes
        ''' </summary>
        ''' <param name="aTaskFilters">
        ''' ignore element if the status dtos are marked as greyout; if they are not, filter status dtos 
        ''' </param>        
        ''' <returns></returns>
        '''<remarks>returns all sampletypes but fills aScannedElements with those that are not grayed out</remarks>
        Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements() As Decimal = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of SampleTypeFullDTO) Implements ISampleTypes.GetHeaders

            ' Single element implementation to avoid multiple call to external libraries
            Dim lFindSingleElementByIdImplementation As New DynamicQueryHelper.FindSingleElementById(Of SampleTypeRecord, Decimal)(AddressOf FindSingleElementByIdImplementation)

            Dim lExpression As Expression(Of Func(Of SampleTypeRecord, Boolean)) = Nothing

            ' Without scanned ids, lExpression stays Nothing and no scanning filter is applied.
            If aScannedElements IsNot Nothing Then
                lExpression = DynamicQueryHelper.GetScanningExpression(aScannedElements, lFindSingleElementByIdImplementation)
            End If
            Return DynamicQueryHelper.GetTemplateHeaders(aTaskFilters, CustomMapper.RndvSt_FullDto,
                                                 aOrderBy, aSkip, aTake, lExpression, aFilterExpression)
        End Function

        ''' <summary>
        ''' Gets the sample type count
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>returns all sampletypes but fills aScannedElements with those that are not grayed out</remarks>
        Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, Optional aScannedElements() As Decimal = Nothing, Optional aFilterExpression As String = Nothing) As Integer Implements ISampleTypes.GetCount

            ' Single element implementation to avoid multiple call to external libraries
            Dim lFindSingleElementByIdImplementation As New DynamicQueryHelper.FindSingleElementById(Of SampleTypeRecord, Decimal)(AddressOf FindSingleElementByIdImplementation)

            Dim lExpression As Expression(Of Func(Of SampleTypeRecord, Boolean)) = Nothing

            ' This must build the same scanning filter as GetHeaders so the count agrees with the
            ' paged list.
            If aScannedElements IsNot Nothing Then
                lExpression = DynamicQueryHelper.GetScanningExpression(aScannedElements, lFindSingleElementByIdImplementation)
            End If

            ' aOrderBy does not change the count, but it is passed through with the same arguments
            ' as GetHeaders.
            Return DynamicQueryHelper.GetCount(aTaskFilters, CustomMapper.RndvSt_FullDto, aOrderBy, lExpression, aFilterExpression, Nothing)
        End Function

        ''' <summary>
        ''' Matches on ST only, so a scanned id selects every version of that sample type.
        ''' </summary>
        Friend Shared Function FindSingleElementByIdImplementation(ByVal aScannedElement As Decimal) As Expression(Of Func(Of SampleTypeRecord, Boolean))
            Return Function(x) x.ST = aScannedElement
        End Function

        ''' <summary>
        ''' Gets the simple list of active SampleTypeHeader 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetActiveSampleTypeHeaders() As IQueryable(Of SampleTypeHeaderDTO) Implements ISampleTypes.GetActiveSampleTypeHeaders
            'IQueryable (not IEnumerable) is mandatory in order to put this into an OData response
            Return Session.Context.RndvSt.Where(Function(lUvSt) lUvSt.ACTIVE = NullableBool.True).Select(CustomMapper.RndvSt_Dto).OrderBy(Function(ox) ox.ShortDescription).ThenBy(Function(ox) ox.ObjectVersion)
        End Function

        ''' <summary>
        ''' Gets the Sample Types headers, for OData support
        ''' </summary>
        ''' <param name="oDataQueryOptions"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetSampleTypesHeader(oDataQueryOptions As ODataQueryOptions(Of SampleTypeFullDTO)) As IQueryable(Of SampleTypeFullDTO) Implements ISampleTypes.GetSampleTypesHeader
            'IQueryable (not IEnumerable) is mandatory in order to put this into an OData response
            Dim lOuter = Session.Context.RndvSt.Select(CustomMapper.RndvSt_Dto)
            ' With no options, the unfiltered database query is returned for the caller to compose
            ' further.
            If oDataQueryOptions Is Nothing Then
                Return lOuter
            Else
                ' ApplyTo returns a non-generic IQueryable. The cast holds only while the query
                ' options keep the element type as SampleTypeFullDTO. AsNoTracking keeps the
                ' results out of the change tracker.
                Return DirectCast(oDataQueryOptions.ApplyTo(lOuter).AsNoTracking().AsQueryable(), IQueryable(Of SampleTypeFullDTO))
            End If
        End Function

        ''' <summary>
        ''' Gets the Sample Types headers, for the lookup
        ''' </summary>
        ''' <param name="oDataQueryOptions"></param>
        ''' <returns></returns>
        ''' <remarks>for OData support</remarks>
        Friend Function GetSampleTypesHeaderFiltered(oDataQueryOptions As ODataQueryOptions(Of SampleTypeKeysDTO)) As IQueryable(Of SampleTypeKeysDTO) Implements ISampleTypes.GetSampleTypesHeaderFiltered
            'IQueryable (not IEnumerable) is mandatory in order to put this into an OData response
            Dim lOuter = Session.Context.RndvSt.Where(Function(x) x.ACTIVE = NullableBool.True).OrderBy(Function(x) x.DESCRIPTION).Select(CustomMapper.RndvSt_KeysDto)
            If oDataQueryOptions Is Nothing Then
                Return lOuter
            Else
                ' Same rule as GetSampleTypesHeader: the cast needs the options to keep
                ' SampleTypeKeysDTO as the element type.
                Return DirectCast(oDataQueryOptions.ApplyTo(lOuter).AsNoTracking().AsQueryable(), IQueryable(Of SampleTypeKeysDTO))
            End If
        End Function

        ''' <summary>
        ''' Gets the Sample Types headers, for the lookup
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>for OData support</remarks>
        Friend Function GetSampleTypesHeader() As IQueryable(Of SampleTypeFullDTO)
            'IQueryable (not IEnumerable) is mandatory in order to put this into an OData response
            Dim mRndvSt = Session.Context.RndvSt.Select(Function(lUvst) lUvst).Select(CustomMapper.RndvSt_FullDto).OrderBy(Function(x) x.ShortDescription)
            ' ToList runs the query now. Anything applied to the returned IQueryable then runs in
            ' memory.
            Return mRndvSt.ThenBy(Function(y) y.ObjectVersion).ToList.AsQueryable
        End Function


        ''' <summary>
        ''' Gets the Sample Types headers, for the lookup
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>for OData support</remarks>
        Friend Function GetSampleTypesHeaderAttribute() As IQueryable(Of SampleTypeFullDTO) Implements ISampleTypes.GetSampleTypesHeaderAttribute
            'IQueryable (not IEnumerable) is mandatory in order to put this into an OData response
            Dim mRndvSt As List(Of SampleTypeRecord) = Session.Context.RndvSt.Include($"{Utils.GetPropertyName(Of SampleTypeRecord, ICollection(Of RndvStAu))(Function(x) x.RndvStAu)}").Select(Function(lUvst) lUvst).ToList()

            ' Records are fully loaded with their RndvStAu links, so the loop changes only the
            ' entities already in memory.
            For Each lUvst As SampleTypeRecord In mRndvSt
                For Each lUvstAu As RndvStAu In lUvst.RndvStAu
                    'check if the Attribute has been already added by the active flag filter
                    If lUvstAu.AU_VERSION = -1 Then

                        'get the attribute
                        Dim lUvau As RndvAu = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lUvstAu.AU AndAlso x.ACTIVE = NullableBool.True)
                        ' Local is checked first to reuse an attribute already loaded in this
                        ' context and avoid a round trip. SingleOrDefault throws if more than one
                        ' active record shares the same AU.
                        If lUvau Is Nothing Then lUvau = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lUvstAu.AU AndAlso x.ACTIVE = NullableBool.True)
                        'set the attribute
                        lUvstAu.RndvAu = lUvau
                    End If
                Next
            Next

            ' The compiled mapper is needed because mRndvSt is an in-memory list, so Select takes
            ' a delegate rather than an expression tree.
            Dim mRndvStDTO As IEnumerable(Of SampleTypeFullDTO) = mRndvSt.Select(CustomMapper.RndvSt_FullDtoCompiled)

            Return mRndvStDTO.AsQueryable
        End Function

        ''' <summary>
        ''' Gets the Sample Types full, for the lookup
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>for OData support</remarks>
        Friend Function GetSampleTypesFull() As IQueryable(Of SampleTypeFullDTO) Implements ISampleTypes.GetSampleTypesFull
            'IQueryable (not IEnumerable) is mandatory in order to put this into an OData response
            Dim mRndvStDTOCollection As New List(Of SampleTypeFullDTO)
            ' ToList finishes the query before the loop, so the lookups inside the loop do not run
            ' while this result is still being read.
            Dim mRndvSt As List(Of SampleTypeFullDTO) = Session.Context.RndvSt.Where(Function(lUvst) lUvst.ACTIVE = NullableBool.True).Select(CustomMapper.RndvSt_FullDto).ToList
            For Each mRndvStDTO As SampleTypeFullDTO In mRndvSt
                ' Each active sample type issues three more lookups (attributes, parameter
                ' profiles, info profiles), so the cost grows with the number of active sample
                ' types.
                mRndvStDTO.Attributes = (New SampleTypeAttributes(Session).GetHeaders(mRndvStDTO.ID, mRndvStDTO.ObjectVersion))
                mRndvStDTO.ParameterProfiles = (New SampleTypeParameterProfiles(Session).GetFullRelations(mRndvStDTO.ID, mRndvStDTO.ObjectVersion))
                mRndvStDTO.InfoProfiles = (New SampleTypeInfoProfiles(Session).GetFullRelations(mRndvStDTO.ID, mRndvStDTO.ObjectVersion))
                mRndvStDTOCollection.Add(mRndvStDTO)
            Next
            Return mRndvStDTOCollection.AsQueryable
        End Function

#End Region

#End Region

#Region "Private Properties"

        'auxiliary component to build complex dynamic queries
        Private ReadOnly Property DynamicQueryHelper() As DynamicQueryHelper
            Get
                ' Created on first use and then reused for this instance, always bound to this
                ' instance's Session.
                If mDynamicQuery Is Nothing Then mDynamicQuery = New DynamicQueryHelper(Session)
                Return mDynamicQuery
            End Get
        End Property

        ' Dynamic query helper
        Private mDynamicQuery As DynamicQueryHelper

#End Region

#End Region

    End Class
End Namespace
