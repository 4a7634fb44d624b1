' Declares the sample services: reading a sample at several levels of detail by id or short
' description, creating samples from a sample type in several ways, planning, copying and cloning,
' saving, cancelling, and assigning parameter profiles, objects and further samples. The info card
' assign and remove operations are inherited from InfoCard.IAssignRemoveInfoCard. Save operations
' take the edited and the previously loaded SampleFullDTO together.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Interfaces

Namespace Sample
  Public Interface ISample
    Inherits InfoCard.IAssignRemoveInfoCard

    Sub UpdateSampleStandardProperties(ByVal aNewSample As SampleFullDTO, ByVal aOldSample As SampleFullDTO)

    ''' <summary>
    ''' aIncludeMethodCells defaults to True, so callers pass False when they don't need the method
    ''' cells.
    ''' </summary>
    Function GetLazy(ByVal aSampleId As Decimal?, Optional ByVal aIncludeMethodCells As Boolean = True) As SampleFullDTO

    Function GetSampleAndAttributes(ByVal aSampleId As Decimal?) As SampleFullDTO

    Function GetFull(ByVal aSampleId As Decimal?) As SampleFullDTO

    Function GetFull(ByVal aSampleShortDescription As String) As SampleFullDTO

    Function GetHeader(ByVal aSampleId As Decimal?) As SampleFullDTO

    ''' <summary>
    ''' Unlike the other getters, this returns the EF entity RndvSc rather than a DTO.
    ''' </summary>
    Function GetSample(ByVal aSampleId As Decimal?) As Global.RnD.Model.EF.RndvSc

    Function GetSamplesForPlateAssignment(ByVal aSampleIds As List(Of Decimal)) As List(Of SampleForPlateAssignmentDTO)


    Function GetHeader(ByVal aSampleShortDescription As String) As SampleHeaderDTO

    Function GetMandatoryInfoFields(ByVal aSample As SampleFullDTO) As IEnumerable(Of InfoFieldFullDTO)

    ''' <summary>
    ''' The three Create overloads share the sample type id and version and differ after that: a
    ''' creation preference with optional context filters, task filters with an optional request id
    ''' and context keys, or a preference with an explicit description and short description.
    ''' </summary>
    Function Create(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?, ByVal aSampleCreationUserPreference As Global.RnD.Common.Enums.ScCreatePg, Optional ByVal aContextFilters As Dictionary(Of String, String) = Nothing) As SampleFullDTO

    Function CreateInterventionSample(ByVal aIntervention As InterventionDTO, ByVal aSampleCreationUserPreference As Global.RnD.Common.Enums.ScCreatePg, ByVal aEquipmentContext As EquipmentFullDTO, Optional ByVal aContextFilters As Dictionary(Of String, String) = Nothing) As SampleFullDTO

    ''' <summary>
    ''' Unlike Create, this returns a list and takes a count in aNumberOfSamples along with a
    ''' reference date.
    ''' </summary>
    Function PlanSample(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?, ByVal aReferenceDate As DateTimeOffset, ByVal aNumberOfSamples As Decimal, Optional ByVal aContextFilters As Dictionary(Of String, String) = Nothing) As List(Of SampleFullDTO)

    Function Create(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?, ByVal aTaskFilterDtos As List(Of TaskFilterDTO), Optional ByVal aRequestId As Decimal? = Nothing, Optional aContext As List(Of ContextKeyDTO) = Nothing) As SampleFullDTO

    Function Create(ByVal aSampleTypeId As Decimal?, ByVal aSampleTypeVersion As Decimal?, ByVal aPreference As Global.RnD.Common.Enums.ScCreatePg, ByVal aSampleDescription As String, ByVal aSampleShortDescription As String) As SampleFullDTO

    Sub UpdateSample(ByVal aNewSample As SampleFullDTO, ByVal aOldSample As SampleFullDTO)

    Function AssignParameterProfiles(ByVal aMixedParameterGroup As IEnumerable(Of MixedParameterGroupDTO)) As IEnumerable(Of ParameterGroupFullDTO)

    Function Copy(ByVal aSample As Decimal?) As SampleFullDTO

    ''' <summary>
    ''' Clone takes a copy count and an optional parent request and returns a list, whereas Copy
    ''' takes only the sample and returns one DTO.
    ''' </summary>
    Function Clone(ByVal aSample As Decimal?, ByVal aNumberOfCopies As Decimal, Optional ByVal aParentRequest As Decimal? = Nothing) As List(Of SampleFullDTO)

    Function CreateSampleWithSameSampleType(ByVal id As System.Nullable(Of Decimal), ByVal taskType As String, ByVal task As String) As SampleFullDTO

    Sub Cancel(ByVal aSampleId As Decimal?)

    Sub CheckRequiredComments(ByVal aSample As SampleFullDTO, ByVal aSampleId As Decimal?)

    Function GetSampleInfoCards(ByVal aId As Decimal) As SampleFullDTO

    Function AssignObjectToSample(ByVal aId As Decimal, ByVal aObjects As List(Of GenericDTOKeys)) As Model.AssignObjectToSampleResponseDTO

    Sub RemoveAssignedSample(ByVal aId As Decimal, ByVal aObjectId As Decimal, ByVal aDescription As String)

    Function GetAssignableSamples(ByVal aId As Decimal) As IQueryable(Of AssignableSampleTypeDTO)

    Function AssignSamples(ByVal aSampleId As Decimal, ByVal aSampleTypes As IEnumerable(Of AssignedSampleTypeDTO)) As List(Of SampleFullDTO)

  End Interface

End Namespace
