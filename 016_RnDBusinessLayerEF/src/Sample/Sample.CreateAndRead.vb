' Creates and reads samples. Each create overload fills an InitializerStub with the new sample id,
' template, template version and context. It then builds a list of context keys and passes
' everything, with an empty extended-parameter list, to CreateInternal. CreateInterventionSample
' then adjusts the created sample and one of its method cells through the tracked EF entities
' before reading it back. The read methods map the header DTO to a SampleFullDTO with AutoMapper
' and fill the collections from helper objects. GetFull fills every collection, GetLazy fills only
' the parameter groups and the SOP flag, and GetSampleAndAttributes fills only the attributes.
Imports AutoMapper
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Metrology
Imports RnD.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Sample
Imports System.Data.Entity.Infrastructure
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports LorriVio
Imports LorriVio.Logger
Imports GV = RnD.Common.GlobalVariables


Namespace Sample

    Partial Public Class Sample
        Inherits BusinessObject
        Implements ISample

#Region "CREATE"

        ''' <summary>
        ''' Creates a sample, optionally tied to a request, with the WhenInfoAvailable creation
        ''' preference. Context keys come from the task filters when these are given; otherwise
        ''' aContext is passed through as is, even when it is Nothing.
        ''' </summary>
        Friend Function Create(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, aTaskFilterDtos As List(Of TaskFilterDTO), Optional aRequestId As Decimal? = Nothing, Optional aContext As List(Of ContextKeyDTO) = Nothing) As SampleFullDTO Implements ISample.Create
            ' The template version stored below is the VERSION of the type resolved here, not the
            ' aSampleTypeVersion argument itself.
            Dim sampleType = GetValidatedSampleType(aSampleTypeId, aSampleTypeVersion)
            Log.InfoFormat("Creating sample with sampleTypeId: {0}", aSampleTypeId)

            Dim initializer As New InitializerStub

            ' The sample id comes from the sample sequence, so it is assigned before
            ' CreateInternal runs.
            initializer.SampleId = SequenceGenerator.GetSequence(Of SampleSequenceRecord)()
            initializer.Template = aSampleTypeId
            initializer.TemplateVersion = sampleType.VERSION
            ' A sample type without a context is stored with context 0. For example, CONTEXT
            ' Nothing gives 0, and CONTEXT 5 gives 5.
            initializer.Context = If(Not sampleType.CONTEXT.HasValue, 0, sampleType.CONTEXT.Value)


            If aRequestId.HasValue Then
                ' An unknown request id raises a translated "ReportNotFound" business exception,
                ' so RequestId is only set for a request that the context can find.
                If Session.Context.RndvRq.FindFast(Session.Context, aRequestId) Is Nothing Then Throw New BusinessException(GetTranslatedException("ReportNotFound"))
                initializer.RequestId = aRequestId
            End If

            Dim contextKeyList As List(Of ContextKeyDTO)

            ' Task filters take precedence: when both task filters and aContext are supplied,
            ' aContext is ignored.
            If aTaskFilterDtos IsNot Nothing Then
                contextKeyList = ContextKeys.GetContextDetails(aTaskFilterDtos, sampleType.CONTEXT, sampleType)
            Else
                contextKeyList = aContext
            End If

            Dim extendedParameters As New List(Of ExtendedParameter)

            Return CreateInternal(initializer, extendedParameters, contextKeyList, ScCreatePg.WhenInfoAvailable, Nothing, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' The caller chooses the creation preference here. A context-filter dictionary is turned
        ''' into context keys; without one, the sample is created with an empty key list.
        ''' </summary>
        Friend Function Create(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, aSampleCreationUserPreference As ScCreatePg, Optional aContextFilters As Dictionary(Of String, String) = Nothing) As SampleFullDTO Implements ISample.Create
            Dim sampleType = GetValidatedSampleType(aSampleTypeId, aSampleTypeVersion)
            Log.InfoFormat("Creating sample with sampleTypeId: {0}", aSampleTypeId)

            Dim initializer As New InitializerStub

            initializer.SampleId = SequenceGenerator.GetSequence(Of SampleSequenceRecord)()
            initializer.Template = aSampleTypeId
            initializer.TemplateVersion = sampleType.VERSION
            initializer.Context = If(Not sampleType.CONTEXT.HasValue, 0, sampleType.CONTEXT.Value)

            Dim contextKeyList As List(Of ContextKeyDTO)

            If aContextFilters IsNot Nothing Then
                contextKeyList = ContextKeys.GetContextDetails(aContextFilters, sampleType.CONTEXT, sampleType)
            Else
                contextKeyList = New List(Of ContextKeyDTO)
            End If

            Dim extendedParameters As New List(Of ExtendedParameter)

            Return CreateInternal(initializer, extendedParameters, contextKeyList, aSampleCreationUserPreference, Nothing, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' This is the only public create overload. It sets the short and long descriptions and
        ''' creates the sample without context keys.
        ''' </summary>
        Public Function Create(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, aSampleCreationUserPreference As ScCreatePg, aSampleDescription As String, aSampleShortDescription As String) As SampleFullDTO Implements ISample.Create
            Dim sampleType = GetValidatedSampleType(aSampleTypeId, aSampleTypeVersion)
            Log.InfoFormat("Creating sample with sampleTypeId: {0}", aSampleTypeId)

            Dim initializer As New InitializerStub

            initializer.SampleId = SequenceGenerator.GetSequence(Of SampleSequenceRecord)()
            initializer.Template = aSampleTypeId
            initializer.TemplateVersion = sampleType.VERSION
            initializer.ShortDescription = aSampleShortDescription
            initializer.Description = aSampleDescription
            initializer.Context = If(Not sampleType.CONTEXT.HasValue, 0, sampleType.CONTEXT.Value)

            Dim contextKeyList As New List(Of ContextKeyDTO)
            Dim extendedParameters As New List(Of ExtendedParameter)

            Return CreateInternal(initializer, extendedParameters, contextKeyList, aSampleCreationUserPreference, Nothing, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' The sample type comes from the intervention. After the normal creation, the sample is
        ''' flagged as an intervention, and its cell for the intervention's method is marked as a
        ''' calibration bound to the given equipment.
        ''' </summary>
        Friend Function CreateInterventionSample(aIntervention As InterventionDTO, aSampleCreationUserPreference As ScCreatePg, aEquipmentContext As EquipmentFullDTO, Optional aContextFilters As Dictionary(Of String, String) = Nothing) As SampleFullDTO Implements ISample.CreateInterventionSample
            Dim sampleType = GetValidatedSampleType(aIntervention.SampleType, aIntervention.SampleTypeVersion)
            Log.InfoFormat("Creating sample with sampleTypeId: {0}", aIntervention.SampleType)

            Dim initializer As New InitializerStub

            initializer.SampleId = SequenceGenerator.GetSequence(Of SampleSequenceRecord)()
            initializer.Template = aIntervention.SampleType
            initializer.TemplateVersion = sampleType.VERSION
            initializer.Context = If(Not sampleType.CONTEXT.HasValue, 0, sampleType.CONTEXT.Value)

            Dim contextKeyList As List(Of ContextKeyDTO)

            If aContextFilters IsNot Nothing Then
                contextKeyList = ContextKeys.GetContextDetails(aContextFilters, sampleType.CONTEXT, sampleType)
            Else
                contextKeyList = New List(Of ContextKeyDTO)
            End If

            Dim extendedParameters As New List(Of ExtendedParameter)

            Dim sample = CreateInternal(initializer, extendedParameters, contextKeyList, aSampleCreationUserPreference, Nothing, Nothing, Nothing)
            ' Loads the entity that CreateInternal just produced, so the flags below are set on
            ' the tracked row.
            Dim rndvSC = Session.Context.RndvSc.FindFast(Session.Context, sample.ID)
            rndvSC.IS_INTERVENTION = NullableBool.True
            ' Resolves the active version of the intervention's method definition. The .Value
            ' calls throw when the method definition or its version is Nothing.
            Dim methodDefinition = VersionValidator.GetActiveVersion(Of RndvMt)(aIntervention.MethodDefinition.Value, aIntervention.MethodDefinitionVersion.Value)
            ' Searches only Local, the entities already tracked by the context, for a cell that
            ' matches the new sample, the method and the resolved method version.
            Dim calibrationMethodCell = Session.Context.RndvScMe.Local.FirstOrDefault(Function(cell) cell.SC = rndvSC.SC AndAlso cell.ME = aIntervention.MethodDefinition AndAlso cell.MT_VERSION = methodDefinition)

            If calibrationMethodCell Is Nothing Then
                ' The error message names the sample type through its short description.
                Throw New BusinessException(String.Format(GetTranslatedException("SampleInterventionMethod"), rndvSC.ST_SHORT_DESC))
            End If

            calibrationMethodCell.CALIBRATION = NullableBool.True
            calibrationMethodCell.EQ = aEquipmentContext.ID
            ' The equipment's id and object version are stored together, so the cell points to a
            ' specific equipment version.
            calibrationMethodCell.EQ_VERSION = aEquipmentContext.ObjectVersion

            ' Re-reads the sample in full, so the returned DTO reflects the intervention and
            ' calibration changes.
            Return GetFull(rndvSC.SC)

        End Function

        ''' <summary>
        ''' Creates a sample from a request template. The caller supplies the id and the type
        ''' information, which are not validated here. The info cards, the parameter groups and the
        ''' template link row are passed on to CreateInternal.
        ''' </summary>
        Friend Function Create(aSampleId As Decimal?, aSampleType As SampleTypeInformation, aReferenceDate As DateTimeOffset, aInfoCards As ICollection(Of InfoCardStub), aParameterGroups As ICollection(Of ParameterGroupStub), aShortDescription As String, aParentRequestTemplate As RequestTemplateRecord, aContext As List(Of ContextKeyDTO)) As SampleFullDTO
            Log.InfoFormat("Create requestSample with sampleCode: {0}", aSampleId)

            Dim initializer As New InitializerStub

            ' aSampleId must have a value, because .Value throws on Nothing.
            initializer.SampleId = aSampleId.Value
            initializer.ShortDescription = aShortDescription
            initializer.Template = aSampleType.SampleType
            initializer.TemplateVersion = aSampleType.SampleTypeVersion
            initializer.Context = If(Not aSampleType.Context.HasValue, 0, aSampleType.Context.Value)

            Dim extendedParameters As New List(Of ExtendedParameter)
            ' The link row is keyed by template code, template version, sample type and sequence.
            ' The sequence tells apart the same sample type appearing twice in one template.
            Dim requestTemplateLinkCell = Session.Context.RndvRtSt.FindFast(Session.Context, aParentRequestTemplate.RT, aParentRequestTemplate.VERSION, aSampleType.SampleType, aSampleType.Sequence)
            Return CreateInternal(initializer, extendedParameters, aContext, ScCreatePg.WhenInfoAvailable, aInfoCards, aParameterGroups, requestTemplateLinkCell)
        End Function

#End Region

#Region "READ"

        ''' <summary>
        ''' Returns Nothing when GetHeader finds no sample; otherwise it fills every collection.
        ''' </summary>
        Friend Function GetFull(aSampleId As Decimal?) As SampleFullDTO Implements ISample.GetFull
            Dim sample = Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(GetHeader(aSampleId))

            If sample IsNot Nothing Then
                ' Attribute values are formatted before being attached, whereas
                ' GetSampleAndAttributes attaches the unformatted headers.
                sample.Attributes = Attributes.FormatAttributeValues(Attributes.GetHeaders(aSampleId).ToList)
                sample.LocationTypes = Locations.GetSampleLocations(aSampleId)
                ' True asks ParameterGroups.GetAll to include the method cells.
                sample.ParameterGroups = ParameterGroups.GetAll(aSampleId, True)
                sample.InfoCards = InfoCards.GetAll(aSampleId)
                sample.AccessRights = AccessRights.GetHeaders(aSampleId).ToList
            End If

            Return sample
        End Function

        ''' <summary>
        ''' Lighter read: attributes, locations, info cards and access rights are set to empty lists
        ''' instead of being loaded. Only the parameter groups are fetched, with method cells only
        ''' when aIncludeMethodCells is True.
        ''' </summary>
        Friend Function GetLazy(aSampleId As Decimal?, Optional aIncludeMethodCells As Boolean = True) As SampleFullDTO Implements ISample.GetLazy
            Dim sample = Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(GetHeader(aSampleId))

            If sample IsNot Nothing Then
                sample.Attributes = New List(Of AttributeDTO)
                sample.LocationTypes = New List(Of LocationTypeDTO)
                sample.ParameterGroups = ParameterGroups.GetAll(aSampleId, aIncludeMethodCells)
                sample.InfoCards = New List(Of InfoCardFullDTO)
                sample.AccessRights = New List(Of AccessRightDTO)
                ' HasSOP is computed only when both the template id and the version are present;
                ' otherwise it keeps the value produced by the mapping.
                If sample.TemplateId.HasValue AndAlso sample.TemplateVersion.HasValue Then
                    sample.HasSOP = SopDocumentAssigner.GetSOPDocument(sample.TemplateId.Value, sample.TemplateVersion.Value) IsNot Nothing
                End If
            End If

            Return sample
        End Function

        ''' <summary>
        ''' Loads only the header and the raw attribute headers. The other collections keep whatever
        ''' the mapping produced.
        ''' </summary>
        Friend Function GetSampleAndAttributes(aSampleId As Decimal?) As SampleFullDTO Implements ISample.GetSampleAndAttributes
            Dim sample = Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(GetHeader(aSampleId))

            If sample IsNot Nothing Then
                sample.Attributes = Attributes.GetHeaders(aSampleId)
            End If

            Return sample
        End Function

        ''' <summary>
        ''' Looks the sample up by short description. Every later lookup uses the id from the found
        ''' header.
        ''' </summary>
        Public Function GetFull(aSampleShortDescription As String) As SampleFullDTO Implements ISample.GetFull
            Dim sampleDTO = GetHeader(aSampleShortDescription)
            Dim fullSample = Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(sampleDTO)

            ' sampleDTO.ID is read only inside this block, so a short description that matches no
            ' header yields Nothing rather than a lookup on a missing id.
            If fullSample IsNot Nothing Then
                fullSample.Attributes = Attributes.FormatAttributeValues(Attributes.GetHeaders(sampleDTO.ID).ToList)
                fullSample.LocationTypes = Locations.GetSampleLocations(sampleDTO.ID)
                fullSample.ParameterGroups = ParameterGroups.GetAll(sampleDTO.ID, True)
                fullSample.InfoCards = InfoCards.GetAll(sampleDTO.ID)
                fullSample.AccessRights = AccessRights.GetHeaders(sampleDTO.ID).ToList
            End If

            Return fullSample
        End Function

#End Region

    End Class

End Namespace
