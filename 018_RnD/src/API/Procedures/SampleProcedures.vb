' Exposes sample operations to API callers by delegating to the business-layer services on
' BusinessObjectFactory and wrapping the returned DTOs in Model objects bound to API. Lookups by
' id or short description go through the session cache, so every wrapper built here rests on the
' DTO that the cache hands back. Assigning a parameter profile rebuilds the sample's complete
' ordered group list and sends it to the service. It then merges the rows now tracked in the EF
' context into the cached sample DTO and resets the wrapper's parameter group cache. All methods
' share the GenericFactorySession's Context and Cache, so their reads and writes see each other's
' tracked entities.
Option Strict On
Option Explicit On

Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.BaseTypes


Namespace API.Procedures
    ''' <summary>
    ''' Most public members implement ISampleProcedures; SaveSampleStandardProperties does not, so
    ''' callers can reach it only through this concrete type.
    ''' </summary>
    Friend Class SampleProcedures
        Inherits Procedure
        Implements ISampleProcedures

#Region " Constructors "

        ''' <summary>
        ''' The factory session passed to the base is the only source of the services, context and
        ''' cache that every method below uses.
        ''' </summary>
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

#End Region

#Region " Public methods "

        Public Function GetSample(aSampleId As Decimal?) As Model.ISample Implements ISampleProcedures.GetSample
            ' aSampleId.Value throws InvalidOperationException when the id is Nothing, rather than
            ' the BusinessException that Copy and Clone raise.
            Return New Model.Sample(GetSampleInternal(aSampleId.Value), API)
        End Function

        Public Function Copy(aSampleId As Decimal?) As Model.ISample Implements ISampleProcedures.Copy
            ' The check runs before the business call, so a missing id never reaches the copy
            ' service.
            If aSampleId Is Nothing Then Throw New BusinessException("Request id is nothing!")

            Dim lCopiedSample As BusinessLayer.Interfaces.Model.SampleFullDTO = BusinessObjectFactory.Sample.Copy(aSampleId)

            Dim lISample As Model.ISample
            ' The copy is wrapped through the customization layer's GetInstance rather than New
            ' Model.Sample, so the returned object can be a customized ISample implementation.
            lISample = BusinessObjectFactory.GenericFactorySession.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of Model.ISample)(lCopiedSample)

            ' The wrapper is registered under the new sample's id; lCopiedSample.ID must have a
            ' value or .Value throws here, after the copy already exists.
            BusinessObjectFactory.GenericFactorySession.Cache.CustomisationSample.Add(lCopiedSample.ID.Value, lISample)

            Return lISample
        End Function

        ''' <summary>
        ''' aNumberOfCopies and aParentRequest are passed to the service unchanged, and one wrapper
        ''' is returned per DTO the service yields, in the same order; unlike Copy, the clones are
        ''' not added to the customisation cache.
        ''' </summary>
        Public Function Clone(aSample As Decimal?, aNumberOfCopies As Decimal, Optional aParentRequest As Decimal? = Nothing) As System.Collections.Generic.List(Of Model.ISample) Implements ISampleProcedures.Clone

            If aSample Is Nothing Then Throw New BusinessException("Sample id is nothing!")
            Dim lClonedSamples = BusinessObjectFactory.Sample.Clone(aSample, aNumberOfCopies, aParentRequest)
            Dim lCustomSamples As New System.Collections.Generic.List(Of Model.ISample)
            For Each lSample In lClonedSamples
                Dim lCustomSample = New Model.Sample(lSample, API)
                lCustomSamples.Add(lCustomSample)
            Next
            Return lCustomSamples
        End Function

        Public Sub SaveSampleStandardProperties(aSample As Model.ISample)
            ' DirectCast fails with InvalidCastException unless the caller passes the concrete
            ' Model.Sample, because UpdateCopy is only available on that type.
            Dim lSample = DirectCast(aSample, Model.Sample)
            Dim lInitialDto = aSample.GetInitialInternalDTO(Of BusinessLayer.Interfaces.Model.SampleFullDTO)()
            Dim lModifiedDto = aSample.GetInternalDTO(Of BusinessLayer.Interfaces.Model.SampleFullDTO)()
            ' The service receives both the initial and the modified DTO so it can compare them;
            ' if it throws, UpdateCopy is never reached and the sample keeps its previous
            ' baseline.
            BusinessObjectFactory.Sample.UpdateSampleStandardProperties(lModifiedDto, lInitialDto)
            lSample.UpdateCopy(lModifiedDto)
        End Sub

        Public Function GetSample(aSampleShortDescription As String) As Model.ISample Implements ISampleProcedures.GetSample
            ' An unknown short description surfaces as the BusinessException raised inside
            ' GetSampleInternal.
            Return New Model.Sample(GetSampleInternal(aSampleShortDescription), API)
        End Function

        Public Function GetSampleMandatoryInfoFields(aSampleShortDescription As String) As System.Collections.Generic.List(Of Model.IInfoField) Implements ISampleProcedures.GetSampleMandatoryInfoFields
            Dim lSample As Model.ISample = GetSample(aSampleShortDescription)
            ' Both public overloads resolve the sample first and then share the private overload,
            ' so the lookup rules of GetSample apply here too.
            Return GetSampleMandatoryInfoFields(lSample)
        End Function

        Public Function GetSampleMandatoryInfoFields(aSampleId As Decimal?) As System.Collections.Generic.List(Of Model.IInfoField) Implements ISampleProcedures.GetSampleMandatoryInfoFields
            Dim lSample As Model.ISample = GetSample(aSampleId)
            Return GetSampleMandatoryInfoFields(lSample)
        End Function

        Public Function GetRequestsOfSample(aSample As Model.ISample) As System.Collections.Generic.IEnumerable(Of Model.IRequest) Implements ISampleProcedures.GetRequestsOfSample
            Dim lRequests As New Generic.List(Of Model.IRequest)
            ' FindFast looks up the sample row by id; a sample with no row yields an empty list
            ' instead of an error.
            Dim lRndvSc = BusinessObjectFactory.GenericFactorySession.Context.RndvSc.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aSample.ID)
            If (lRndvSc Is Nothing) Then Return lRequests

            If lRndvSc.RndvRqSc.Any() Then
                Dim lRequestLinks = lRndvSc.RndvRqSc.ToList()
                For Each lRequestLink In lRequestLinks
                    ' Each link's RQ key is resolved through the request cache, so a request
                    ' linked several times is fetched from the same cache entry each time.
                    Dim lSampleDTO = BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddRequestFullDTO(lRequestLink.RQ, BusinessObjectFactory, Nothing)
                    Dim lSample As New Model.Request(lSampleDTO, API)
                    lRequests.Add(lSample)
                Next
                ' Both return paths give back the same list, which stays empty when the sample has
                ' no request links.
                Return lRequests
            End If

            Return lRequests
        End Function

        Public Function CreateSample(aShortDescription As String, Optional aCreationType As ScCreatePg = Nothing) As Model.ISample Implements ISampleProcedures.CreateSample
            ' Only active sample types match; SingleOrDefault throws if two active types share the
            ' short description.
            Dim lSampleType = (From lRndvSt In BusinessObjectFactory.GenericFactorySession.Context.RndvSt
                               Where lRndvSt.SHORT_DESC = aShortDescription AndAlso lRndvSt.ACTIVE = NullableBool.True
                             ).SingleOrDefault()

            If lSampleType Is Nothing Then
                Throw New BusinessException($"Sample Type with ShortDescription: '{aShortDescription}' was not found!")
            End If

            ' The found type's ST and VERSION feed the id-based overload, so both overloads create
            ' samples the same way.
            Return CreateSample(lSampleType.ST, lSampleType.VERSION, aCreationType)
        End Function

        Public Function CreateSample(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, Optional aCreationType As ScCreatePg = Nothing) As Model.ISample Implements ISampleProcedures.CreateSample
            Dim lCreatedSample = BusinessObjectFactory.Sample.Create(aSampleTypeId, aSampleTypeVersion, aCreationType, Nothing)
            ' The created DTO is passed to the same cache call that GetSampleInternal reads from,
            ' keyed by the new sample id.
            BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddSampleFullDTO(lCreatedSample.ID.Value, BusinessObjectFactory, lCreatedSample)
            Return New Model.Sample(lCreatedSample, API)
        End Function

        Public Sub ChangeStatus(aSample As Model.ISample, aStatusId As Decimal, Optional aComment As String = Nothing) Implements ISampleProcedures.ChangeStatus
            Dim lSample = DirectCast(aSample, Model.Sample)

            ' A history comment is written only for a non-empty comment, and it is written before
            ' the status change; the same comment is also passed on to the status modifier.
            If Not String.IsNullOrEmpty(aComment) Then
                BusinessObjectFactory.Comment.AddHistoryComment(lSample.InternalDTO.GetEntity(Of Model.EF.RndvSc)(BusinessObjectFactory.GenericFactorySession), aComment, True)
            End If

            ' ModifyStatusWithAllTransitions acts on the sample's internal DTO directly, so the
            ' wrapper passed in sees the result without being reloaded.
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lSample.InternalDTO, False, True, aComment)
        End Sub

        Public Sub InitAndCreateDetails(aSample As Model.ISample) Implements ISampleProcedures.InitAndCreateDetails
            ' The type information is built from the sample's own type and version, so details are
            ' created for the template the sample already has.
            Dim lSampleTypeInformation = New BusinessLayer.EF.Sample.SampleTypeInformation(BusinessObjectFactory.GenericFactorySession, aSample.SampleType, aSample.SampleTypeVersion, Nothing)
            BusinessObjectFactory.SampleParameterGroups.InitAndCreateDetails(aSample.ID, lSampleTypeInformation)
            ' The reset makes the wrapper drop its parameter groups, so the groups created above
            ' are picked up the next time they are read.
            aSample.ResetParameterGroupCache()
        End Sub

        Public Function GetWorksheetsOfSample(aSample As Model.ISample) As System.Collections.Generic.IEnumerable(Of Model.IWorksheet) Implements ISampleProcedures.GetWorksheetsOfSample
            ' The links are loaded into memory first; the second query then follows each link's
            ' RndvWs navigation and resolves the worksheet DTO through the cache.
            Dim lWs As List(Of Model.EF.RndvWsSc) = (From s In BusinessObjectFactory.GenericFactorySession.Context.RndvWsSc
                                                     Where s.SC.Value = aSample.ID.Value
                                                     Select s).ToList()
            Return (From rndvWs In (From s In lWs Select s.RndvWs).ToList()
                    Select New Model.Worksheet(BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddWorksheetFullDTO(rndvWs.WS, BusinessObjectFactory, Nothing), API)
                    ).Cast(Of Model.IWorksheet)().ToList()
        End Function

        Public Sub AssignAttribute(aSample As Model.ISample, aAttribute As Model.IAttribute) Implements ISampleProcedures.AssignAttribute
            Dim lAttribute = aAttribute.GetInternalDTO(Of BusinessLayer.Interfaces.Model.AttributeDTO)()
            ' ParentId is written onto the attribute's own internal DTO, so the caller's attribute
            ' object stays bound to this sample after the call.
            lAttribute.ParentId = aSample.ID

            BusinessObjectFactory.SampleAttributes.AssignAttribute(lAttribute)
        End Sub

        Public Sub RemoveAttribute(aSample As Model.ISample, aAttribute As Model.IAttribute) Implements ISampleProcedures.RemoveAttribute
            Dim lAttribute = aAttribute.GetInternalDTO(Of BusinessLayer.Interfaces.Model.AttributeDTO)()
            lAttribute.ParentId = aSample.ID
            ' if sequence is not specified, then mark that the attribute from the last position should be removed
            If (lAttribute.Sequence Is Nothing) Then
                ' If the sample holds the same attribute more than once, the last entry wins; for
                ' example, entries with ID 7 at sequences 1 and 3 give Sequence 3. If no entry
                ' matches, Sequence stays Nothing.
                Dim lLastAttribute As Model.IAttribute = aSample.Attributes.Where(Function(x) x.ID.Value = aAttribute.ID.Value).LastOrDefault
                lAttribute.Sequence = If(lLastAttribute Is Nothing, Nothing, lLastAttribute.Sequence)
            End If

            BusinessObjectFactory.SampleAttributes.DeleteAttribute(lAttribute)
        End Sub

        ''' <summary>
        ''' A single group DTO is built from the profile id, version, context and five context keys,
        ''' then placed by Assign; the default aPosition of -1 appends it after the existing groups.
        ''' </summary>
        Public Sub AssignParameterProfile(aSample As Model.ISample, aParameterProfile As Decimal, aVersion As Decimal, aParameterProfileContext As Decimal, aParameterProfileKey1 As String,
          aParameterProfileKey2 As String, aParameterProfileKey3 As String, aParameterProfileKey4 As String, aParameterProfileKey5 As String, Optional aPosition As Integer = -1) Implements ISampleProcedures.AssignParameterProfile

            Dim lParameterGroup As New BusinessLayer.Interfaces.Model.MixedParameterGroupDTO

            lParameterGroup.Sample = aSample.ID
            lParameterGroup.ParameterProfileId = aParameterProfile
            lParameterGroup.ParameterProfileVersion = aVersion

            lParameterGroup.Context = aParameterProfileContext
            lParameterGroup.CONTEXT_KEY1 = aParameterProfileKey1
            lParameterGroup.CONTEXT_KEY2 = aParameterProfileKey2
            lParameterGroup.CONTEXT_KEY3 = aParameterProfileKey3
            lParameterGroup.CONTEXT_KEY4 = aParameterProfileKey4
            lParameterGroup.CONTEXT_KEY5 = aParameterProfileKey5

            Dim lParameterGroupList As New List(Of BusinessLayer.Interfaces.Model.MixedParameterGroupDTO) From {
                lParameterGroup
            }

            Assign(aSample, lParameterGroupList, aPosition)
        End Sub

        Public Function CreateSubSamples(aSample As Model.ISample, aSampleTypes As IEnumerable(Of Model.ITemplateInfo), aCount As Integer) As IEnumerable(Of Model.ISample) Implements ISampleProcedures.CreateSubSamples
            ' Every template receives the same count; for example, two templates with aCount 3
            ' give two entries, each asking for three sub-samples.
            Dim lAssignedSampleTypeDto = (From s In aSampleTypes Select New BusinessLayer.Interfaces.Model.AssignedSampleTypeDTO With {
                                                                               .ID = s.ID.Value,
                                                                               .Version = s.Version.Value,
                                                                               .Count = aCount}).ToArray()

            Dim lSampleDtoList As List(Of BusinessLayer.Interfaces.Model.SampleFullDTO) = BusinessObjectFactory.Sample.AssignSamples(aSample.ID.Value, lAssignedSampleTypeDto)
            ' Callers get Nothing, not an empty sequence, when the service assigns no samples.
            If lSampleDtoList Is Nothing OrElse lSampleDtoList.Count = 0 Then Return Nothing
            Return (From s In lSampleDtoList Select BusinessLayerAPI.GetInstance(Of Model.ISample)(s)).ToList()
        End Function

        Public Sub AssignSampleToSample(aParentSampleId As Decimal, aSamplesToAssign As System.Collections.Generic.List(Of Decimal)) Implements ISampleProcedures.AssignSampleToSample
            ' Each id is wrapped in a GenericDTOKeys with only ID set, because that is the shape
            ' AssignObjectToSample takes.
            Dim lSamples As List(Of GenericDTOKeys) = (From s In aSamplesToAssign
                                                       Select New GenericDTOKeys With {.ID = s}).ToList()
            BusinessObjectFactory.Sample.AssignObjectToSample(aParentSampleId, lSamples)
        End Sub

        Public Sub RemoveAssignedSample(aParentSampleId As Decimal, aSampleToRemoveId As Decimal, aRemovedSampleDescription As String) Implements ISampleProcedures.RemoveAssignedSample
            BusinessObjectFactory.Sample.RemoveAssignedSample(aParentSampleId, aSampleToRemoveId, aRemovedSampleDescription)
        End Sub

        Public Function GetActiveSamples() As Generic.List(Of Model.ISample) Implements ISampleProcedures.GetActiveSamples
            Dim lSamples = BusinessObjectFactory.Samples.GetActiveSamples().ToList()
            ' The DTO list is materialized before conversion, so the service query runs once and
            ' the wrappers are built from a fixed list.
            Return RnD.Utilities.WrapperConverter.GetSamples(lSamples, API).ToList()
        End Function

#End Region

#Region " Private methods "

        Private Function GetSampleInternal(aSampleId As Decimal) As BusinessLayer.Interfaces.Model.SampleFullDTO
            ' Lookups by id always go through the session cache, which the creation paths above
            ' also fill.
            Return BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddSampleFullDTO(aSampleId, BusinessObjectFactory, Nothing)
        End Function

        Private Function GetSampleInternal(aSampleShortDescription As String) As BusinessLayer.Interfaces.Model.SampleFullDTO

            ' Local holds only entities already tracked by the context, including ones added but
            ' not yet saved, so a sample created in this session is found before any database
            ' query runs.
            Dim lSample = (From ix In BusinessObjectFactory.GenericFactorySession.Context.RndvSc.Local
                          Where ix.SC_VALUE = aSampleShortDescription
                          ).SingleOrDefault()

            If (lSample Is Nothing) Then
                ' Only when nothing is tracked is the database queried; in either query,
                ' SingleOrDefault throws if two samples share the same SC_VALUE.
                lSample = (From ix In BusinessObjectFactory.GenericFactorySession.Context.RndvSc
                          Where ix.SC_VALUE = aSampleShortDescription
                          ).SingleOrDefault()
            End If

            If (lSample Is Nothing) Then
                Throw New BusinessException($"Sample with ShortDescription: '{aSampleShortDescription}' was not found!")
            End If
            Return BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddSampleFullDTO(lSample.SC, BusinessObjectFactory, Nothing)
        End Function

        Private Sub Assign(aSample As Model.ISample, aParameterGroups As IEnumerable(Of BusinessLayer.Interfaces.Model.MixedParameterGroupDTO),
                            Optional aPosition As Integer = -1)

            Dim lCurrentParameterGroups = aSample.ParameterGroups
            Dim lSampleService = BusinessObjectFactory.Sample

            ' The sample's current group rows are mapped to full DTOs and then to mixed DTOs
            ' numbered from 0; FindFast's result is used without a check, so the sample must
            ' exist.
            Dim lMixedParameterGroups = MapToMixed(BusinessObjectFactory.GenericFactorySession.Context.RndvSc.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aSample.ID).RndvScPg.Select(BusinessLayer.EF.Common.CustomMapper.RndvScPg_FullDtoCompiled).ToList()).ToList()

            ' A negative position means append; with three existing groups, -1 gives index 3,
            ' while 1 inserts before the group that was at position 1. Insert throws if aPosition
            ' is greater than the current count.
            Dim lNewIndex As Integer = If(aPosition < 0, lMixedParameterGroups.Count, aPosition)

            For Each lParameterGroup In aParameterGroups
                lParameterGroup.Sample = aSample.ID
                lParameterGroup.Position = lNewIndex
                ' Several new groups are inserted one after another from the starting index, so
                ' they keep their relative order.
                lMixedParameterGroups.Insert(lNewIndex, lParameterGroup)
                lNewIndex = lNewIndex + 1
            Next

            ' Renumbering makes positions contiguous; for example, existing A, B, C with X
            ' inserted at 1 become A0, X1, B2, C3, replacing the provisional values set in the
            ' loop.
            For i = 0 To lMixedParameterGroups.Count - 1
                lMixedParameterGroups(i).Position = i
            Next

            ' The service receives the whole ordered list, not just the new groups, so it can see
            ' every position that has shifted.
            lSampleService.AssignParameterProfiles(lMixedParameterGroups)

            ' The cached full DTO behind the wrapper is fetched so its parameter group list can be
            ' updated in place.
            Dim lCacheSample = BusinessLayerAPI.GetInstance(Of BusinessLayer.Interfaces.Model.SampleFullDTO)(aSample)

            Dim lSampleParameterGroup = lCacheSample.ParameterGroups.ToList()
            ' Tracked RndvScPg rows of this sample whose (SC, PG, PGNODE) key has no match in the
            ' cached list are treated as newly assigned and appended.
            Dim lNewAssignedParameterGroups = (From ipg In BusinessObjectFactory.GenericFactorySession.Context.RndvScPg.Local
                                               Where ipg.SC = aSample.ID.Value AndAlso (Not (From pg In lSampleParameterGroup
                                                           Where ipg.SC = pg.SampleId.Value AndAlso
                                                           ipg.PG = pg.ParameterGroup.Value AndAlso
                                                           ipg.PGNODE = pg.ParameterGroupNode.Value).Any()
                                                     )
                                              ).ToList()

            Dim lNewAssignedParameterGroupDTO = (From ixp In lNewAssignedParameterGroups
                                               Select BusinessLayer.EF.Common.CustomMapper.RndvScPg_FullDtoCompiled(ixp)
                                              ).ToList()

            ' Existing cached entries keep their order, and the newly tracked rows follow them.
            lSampleParameterGroup.AddRange(lNewAssignedParameterGroupDTO)

            lCacheSample.ParameterGroups = lSampleParameterGroup

            ' Without this reset the wrapper would go on serving the parameter groups it had read
            ' before the assignment.
            aSample.ResetParameterGroupCache()
        End Sub

        Private Function GetSampleMandatoryInfoFields(aSample As Model.ISample) As System.Collections.Generic.List(Of Model.IInfoField)

            For Each lInfoCard In aSample.InfoCards
                Dim lInfoFields = lInfoCard.InfoFields
            Next

            Dim lResult = New List(Of Model.IInfoField)
            ' The business layer decides which info fields are mandatory from the sample's
            ' internal DTO; each result is wrapped as an RndvScIi info field bound to this sample.
            Dim lSample = aSample.GetInternalDTO(Of BusinessLayer.Interfaces.Model.SampleFullDTO)()
            Dim lSampleMandatoryInfoFields = BusinessObjectFactory.Sample.GetMandatoryInfoFields(lSample)
            lResult.AddRange(From lInfoFieldDTO In lSampleMandatoryInfoFields
                                Let lInfoField = New Model.InfoField(Of Model.EF.RndvScIi)(lInfoFieldDTO, API, aSample)
                                Select CType(lInfoField, Model.IInfoField))
            Return lResult
        End Function

        ''' <summary>
        ''' Positions follow the order of aSource, starting at 0; three header DTOs become mixed
        ''' DTOs at positions 0, 1 and 2.
        ''' </summary>
        Private Function MapToMixed(aSource As System.Collections.Generic.IEnumerable(Of BusinessLayer.Interfaces.Model.ParameterGroupHeaderDTO)) As IEnumerable(Of BusinessLayer.Interfaces.Model.MixedParameterGroupDTO)
            Dim lResult As New List(Of BusinessLayer.Interfaces.Model.MixedParameterGroupDTO)
            Dim lPosition = 0
            For Each lPgDto In aSource
                Dim lMixedParameterGroup As New BusinessLayer.Interfaces.Model.MixedParameterGroupDTO
                ' CustomMapper copies the header fields into the mixed DTO first, and Position is
                ' set afterwards so the mapped value cannot override it.
                BusinessLayer.EF.Common.CustomMapper.Map(lPgDto, lMixedParameterGroup)
                lMixedParameterGroup.Position = lPosition
                lPosition = lPosition + 1
                lResult.Add(lMixedParameterGroup)
            Next
            Return lResult
        End Function


#End Region

    End Class
End Namespace
