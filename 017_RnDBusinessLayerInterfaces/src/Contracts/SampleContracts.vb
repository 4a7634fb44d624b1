' Mirrors Sample.ISample member by member in a MustInherit, Friend class, so the interface's
' lookups, creation overloads, updates, info-card and assignment members are declared in one place
' that cannot itself be instantiated. The throwing members raise NotSupportedException. None of
' the bodies is Overridable, so a subclass cannot replace them with Overrides. Most ids are
' nullable Decimal, and several Optional parameters default to Nothing, which for reference types
' means no object and for a plain Decimal means 0.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Contracts

    ''' <summary>
    ''' No constructor is declared, so VB supplies a Protected parameterless one; derived classes
    ''' inside this assembly can be created, and calls on them reach these throwing bodies.
    ''' </summary>
    Friend MustInherit Class SampleContracts
        Implements Sample.ISample

#Region "IRndvSc Implementations"

        ''' <summary>
        ''' aIncludeMethodCells defaults to True, so a caller that omits it gets the True behaviour
        ''' and must pass False explicitly to change it.
        ''' </summary>
        Public Function GetLazy(aSampleId As Decimal?, Optional aIncludeMethodCells As Boolean = True) As SampleFullDTO Implements Sample.ISample.GetLazy
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Unlike the other getters, this one returns the RndvSc entity type from RnD.Model.EF
        ''' rather than a DTO, which is why that namespace is imported.
        ''' </summary>
        Public Function GetSample(aSampleId As Decimal?) As RndvSc Implements Sample.ISample.GetSample
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes a list of ids rather than a single one, so one call covers a batch and returns a
        ''' list of SampleForPlateAssignmentDTO.
        ''' </summary>
        Public Function GetSamplesForPlateAssignment(aSampleIds As List(Of Decimal)) As List(Of SampleForPlateAssignmentDTO) Implements Sample.ISample.GetSamplesForPlateAssignment
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetSampleAndAttributes(aSampleId As Decimal?) As SampleFullDTO Implements Sample.ISample.GetSampleAndAttributes
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' GetFull has this id overload and a short-description overload below; both return
        ''' SampleFullDTO, and each Implements clause binds to the matching ISample overload by
        ''' signature.
        ''' </summary>
        Public Function GetFull(aSampleId As Decimal?) As SampleFullDTO Implements Sample.ISample.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub UpdateSampleStandardProperties(aNewSample As SampleFullDTO, aOldSample As SampleFullDTO) Implements Sample.ISample.UpdateSampleStandardProperties
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Function GetFull(aSampleShortDescription As String) As SampleFullDTO Implements Sample.ISample.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' The id overload of GetHeader returns SampleFullDTO while the short-description overload
        ''' below returns SampleHeaderDTO, so code switching between them gets different types back.
        ''' </summary>
        Public Function GetHeader(aSampleId As Decimal?) As SampleFullDTO Implements Sample.ISample.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetHeader(aSampleShortDescription As String) As SampleHeaderDTO Implements Sample.ISample.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetMandatoryInfoFields(aSample As SampleFullDTO) As IEnumerable(Of InfoFieldFullDTO) Implements Sample.ISample.GetMandatoryInfoFields
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

#End Region

#Region "ISample Implementations"

        ''' <summary>
        ''' aNumberOfSamples is a Decimal, not an Integer, so the signature does not itself restrict
        ''' it to whole numbers; aReferenceDate is a non-nullable DateTimeOffset and must be given.
        ''' </summary>
        Public Function PlanSample(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, aReferenceDate As DateTimeOffset, aNumberOfSamples As Decimal, Optional aContextFilters As Dictionary(Of String, String) = Nothing) As List(Of SampleFullDTO) Implements Sample.ISample.PlanSample
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Three Create overloads exist: this one is told apart by its List(Of TaskFilterDTO) third
        ''' parameter, the next by ScCreatePg plus an optional dictionary, the last by ScCreatePg
        ''' plus two strings; overload resolution picks among them by these types and counts.
        ''' </summary>
        Public Function Create(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, aTaskFilterDtos As List(Of TaskFilterDTO), Optional aRequestId As Decimal? = Nothing, Optional aContext As List(Of ContextKeyDTO) = Nothing) As SampleFullDTO Implements Sample.ISample.Create
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function Create(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, aSampleCreationUserPreference As ScCreatePg, Optional aContextFilters As Dictionary(Of String, String) = Nothing) As SampleFullDTO Implements Sample.ISample.Create
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Has no Optional parameters, so both description strings must be passed; a call with only
        ''' three arguments therefore resolves to the ScCreatePg overload above instead.
        ''' </summary>
        Public Function Create(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?, aPreference As ScCreatePg, aSampleDescription As String, aSampleShortDescription As String) As SampleFullDTO Implements Sample.ISample.Create
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' aEquipmentContext is a full equipment DTO rather than an id, so the caller supplies the
        ''' loaded equipment alongside the intervention.
        ''' </summary>
        Public Function CreateInterventionSample(aIntervention As InterventionDTO, aSampleCreationUserPreference As ScCreatePg, aEquipmentContext As EquipmentFullDTO, Optional aContextFilters As Dictionary(Of String, String) = Nothing) As SampleFullDTO Implements Sample.ISample.CreateInterventionSample
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' New and old samples are passed together, the same pairing UpdateSampleStandardProperties
        ''' uses.
        ''' </summary>
        Public Sub UpdateSample(aNewSample As SampleFullDTO, aOldSample As SampleFullDTO) Implements Sample.ISample.UpdateSample
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Accepts any sequence of mixed parameter group DTOs and returns ParameterGroupFullDTO
        ''' items, not the mixed type passed in.
        ''' </summary>
        Public Function AssignParameterProfiles(aMixedParameterGroup As IEnumerable(Of MixedParameterGroupDTO)) As IEnumerable(Of ParameterGroupFullDTO) Implements Sample.ISample.AssignParameterProfiles
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function Copy(aSample As Decimal?) As SampleFullDTO Implements Sample.ISample.Copy
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Returns a List, unlike Copy, since aNumberOfCopies samples are asked for; aParentRequest
        ''' defaults to Nothing, an empty nullable Decimal.
        ''' </summary>
        Public Function Clone(aSample As Decimal?, aNumberOfCopies As Decimal, Optional aParentRequest As Decimal? = Nothing) As List(Of SampleFullDTO) Implements Sample.ISample.Clone
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Its parameters use lower-case names without the a prefix, unlike the rest of the class,
        ''' so named-argument callers must write id, taskType and task.
        ''' </summary>
        Public Function CreateSampleWithSameSampleType(id As Decimal?, taskType As String, task As String) As SampleFullDTO Implements Sample.ISample.CreateSampleWithSameSampleType
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub Cancel(aSampleId As Decimal?) Implements Sample.ISample.Cancel
        End Sub

        Public Sub CheckRequiredComments(aSample As SampleFullDTO, aSampleId As Decimal?) Implements Sample.ISample.CheckRequiredComments
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

#End Region

#Region "Info Card"

        Public Function GetSampleInfoCards(aId As Decimal) As SampleFullDTO Implements Sample.ISample.GetSampleInfoCards
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' aVersion is Optional with default Nothing, which for a non-nullable Decimal is 0D; an
        ''' omitted version therefore arrives as 0, not as a missing value.
        ''' </summary>
        Public Function GetConfiguredInfoProfiles(aSampleId As Decimal, Optional aVersion As Decimal = Nothing) As List(Of InfoProfileHeaderDTO) Implements Sample.ISample.GetConfiguredInfoProfiles
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Same default as above, so omitting aVersion passes 0; the result is a dedicated
        ''' AssignInfoCardResponseDTO rather than the updated sample.
        ''' </summary>
        Public Function AddInfoCards(aInfoProfiles As List(Of GenericDTOKeys), aSampleId As Decimal, Optional aVersion As Decimal = Nothing) As AssignInfoCardResponseDTO Implements Sample.ISample.AddInfoCards
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO) Implements Sample.ISample.DeleteInfoCard
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

#End Region

#Region "ALCOA+"

        ''' <summary>
        ''' The ALCOA+ members take plain Decimal ids, unlike the nullable ids used elsewhere in
        ''' this class, so Nothing passed for aId arrives as 0.
        ''' </summary>
        Public Function AssignObjectToSample(aId As Decimal, aObjects As List(Of GenericDTOKeys)) As AssignObjectToSampleResponseDTO Implements Sample.ISample.AssignObjectToSample
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub RemoveAssignedSample(aId As Decimal, aObjectId As Decimal, aDescription As String) Implements Sample.ISample.RemoveAssignedSample
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Returns IQueryable, leaving evaluation to the caller; AssignSamples below takes
        ''' AssignedSampleTypeDTO items and returns the resulting samples as a List.
        ''' </summary>
        Public Function GetAssignableSamples(aId As Decimal) As IQueryable(Of AssignableSampleTypeDTO) Implements Sample.ISample.GetAssignableSamples
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function AssignSamples(aSampleId As Decimal, aSampleTypes As IEnumerable(Of AssignedSampleTypeDTO)) As List(Of SampleFullDTO) Implements Sample.ISample.AssignSamples
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

#End Region

    End Class

End Namespace
