' Defines the data shapes for request templates: a header with scalar settings, a full form that
' adds nested collections, access rights and translations, and a small summary used for
' assignment. The full DTO inherits every header field and its declared MaxLength, Required and
' MaxRangeDecimal limits. Its EvaluateNestedTypes method turns assigned sequences into concrete
' lists, so later code can enumerate them many times without re-running a deferred query. The
' header exposes identity, version, lifecycle and context through its interfaces, and hides
' same-named base members with Overloads.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model


    ''' <summary>
    ''' Full form of a request template. The five IEnumerable collections keep whatever sequence was
    ''' assigned until EvaluateNestedTypes runs. AccessRights, Translations and
    ''' LocalizableProperties are declared as lists from the start.
    ''' </summary>
    <HasUpshotModel("Validation.RequestTemplate")>
    Public Class RequestTemplateFullDTO
        Inherits RequestTemplateHeaderDTO

        Implements IConfigurationalDTOWithTranslations,
                   IHasAttributes,
                   IEnumeratorEvaluator


        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
        Public Property LocationTypes As IEnumerable(Of LocationTypeDTO)
        Public Property ChildRequests As IEnumerable(Of RequestTemplateRequestTemplateFullDTO)
        Public Property SampleTypes As IEnumerable(Of RequestTemplateSampleTypeFullDTO)
        Public Property InfoProfiles As IEnumerable(Of RequestTemplateInfoProfileFullDTO)

        Public Property AccessRights As List(Of AccessRightDTO)
        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        Public Property AssignedFormulationLayout As AssignedFormulationTypeLayouts

        ''' <summary>
        ''' The parameterless constructor leaves every collection as Nothing, and
        ''' EvaluateNestedTypes allows for that.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Each collection is checked on its own, so a Nothing collection stays Nothing rather than
        ''' becoming an empty list, and callers must still tell absent apart from empty. ToList
        ''' always builds a new list, so calling this twice copies again but changes no contents.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes

            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList()
            End If
            If LocationTypes IsNot Nothing Then
                LocationTypes = LocationTypes.ToList()
            End If
            If ChildRequests IsNot Nothing Then
                ChildRequests = ChildRequests.ToList
            End If
            If SampleTypes IsNot Nothing Then
                SampleTypes = SampleTypes.ToList
            End If
            If InfoProfiles IsNot Nothing Then
                InfoProfiles = InfoProfiles.ToList
            End If
        End Sub
    End Class

    Public Class RequestTemplateHeaderDTO

        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle,
                   ISupportsVersioning,
                   IHasId,
                   IHasContext,
                   IAssignableToWorkspaceDTO

        ''' <summary>
        ''' One value serves both ISupportsVersioning.ObjectId and IHasId.ID, so the two interfaces
        ''' can never disagree. Nothing marks a template without an ID.
        ''' </summary>
        Public Overloads Property ID As Decimal? Implements ISupportsVersioning.ObjectId, IHasId.ID

        ''' <summary>
        ''' Required makes a null version fail validation, even though the type allows Nothing.
        ''' </summary>
        <Required>
        <MaxRangeDecimal(12, 4)>
        Public Overloads Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion

        Public Property EffectiveFrom As DateTimeOffset?
        Public Property EffectiveTill As DateTimeOffset?

        <MaxLength(80)>
        Public Property Description As String

        <MaxLength(80)>
        Public Property DescriptionDocument As String

        <MaxRangeDecimal(12, 4)>
        Public Property DescriptionDocumentVersion As Decimal?

        Public Property IsTemplate As NullableBool

        ''' <summary>
        ''' ID of User who confirmed the Request Template
        ''' </summary>
        <MaxLength(1)>
        Public Property ConfirmUserId As String

        ''' <summary>
        ''' Number of Planned Requests is Null for Single Requests
        ''' </summary>
        <MaxRangeDecimal(3)>
        Public Property NumberOfPlannedRequests As Decimal?

        Public Property FrequencyType As FrequencyType

        ''' <summary>
        ''' Non-nullable, so FrequencyValue is 0 when unset rather than absent, unlike
        ''' NumberOfPlannedRequests.
        ''' </summary>
        <MaxRangeDecimal(5)>
        Public Property FrequencyValue As Decimal

        <MaxLength(20)>
        Public Property FrequencyUnit As String

        Public Property InvertFrequency As NullableBool

        Public Property LastScheduled As DateTimeOffset?

        ''' <summary>
        ''' Also non-nullable and 0 by default.
        ''' </summary>
        <MaxRangeDecimal(5)>
        Public Property LastCount As Decimal

        <MaxLength(40)>
        Public Property LastValue As String

        <MaxRangeDecimal(3)>
        Public Property Priority As Decimal?

        <MaxLength(20)>
        Public Property LabelFormat As String

        <MaxLength(1)>
        Public Property AllowAnySampleType As String

        Public Property AllowAnyInfoProfile As NullableBool

        Public Property HasFormulaWorkbench As NullableBool

        <MaxLength(1)>
        Public Property AllowNewSample As String

        Public Property AddSampleTypeParameterProfile As ThreeState

        ''' <summary>
        ''' Request Template responsible
        ''' </summary>
        <MaxRangeDecimal(12)>
        Public Property PlannedResponsible As Decimal?


        Public Property SampleCodeMask As String

        <MaxLength(20)>
        Public Property ShortDescription As String

        Public Property RequestCodeMask As String

        ''' <summary>
        ''' LifeCycle ID for Request
        ''' </summary>
        <MaxRangeDecimal(12, 0)>
        Public Property RequestLifeCycle As Decimal?

        ''' <summary>
        ''' LifeCycle Version for Request
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Public Property RequestLifeCycleVersion As Decimal?

        Public Property InheritAttribute As ThreeState

        <MaxLength(1)>
        Public Property InheritGroupKey As String

        <MaxLength(2)>
        Public Property RequestTemplateClass As String

        Public Property LogHistory As NullableBool

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

        <MaxLength(40)>
        Public Property LifeCycleDescription As String

        <MaxLength(255)>
        Public Property StatusStyle1 As String

        <MaxLength(255)>
        Public Property ModifyReason As String

        ''' <summary>
        ''' True for any non-empty ModifyReason. A single space counts as a comment, because
        ''' IsNullOrEmpty does not trim.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(ModifyReason)
            End Get
        End Property

        <MaxLength(20)>
        Public Property RequestTemplateType As String

        <MaxLength(20)>
        Public Property RequestTemplateTypeParent As String

        Public Property RequestTemplateTypeDescription As String

        ''' <summary>
        ''' Backs IHasContext.CONTEXT. Nothing means no context is set.
        ''' </summary>
        <MaxRangeDecimal(12)>
        Public Overloads Property CONTEXT As Decimal? Implements IHasContext.CONTEXT

        <MaxLength(20)>
        Public Property RequestTemplateContextDescription As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Fixed to RequestTemplate for every instance, so versioning code can tell this DTO's kind
        ''' without looking at its data.
        ''' </summary>
        Public Overloads ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
            Get
                Return ObjectType.RequestTemplate
            End Get
        End Property

        ''' <summary>
        ''' For example, ShortDescription "ABC" and ObjectVersion 1.5 give "RT: ABC Version: 1.5."
        ''' in a culture that uses a dot as decimal separator. A Nothing version gives "RT: ABC
        ''' Version: .".
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("RT: {0} Version: {1}.", Me.ShortDescription, Me.ObjectVersion)
        End Function

        ''' <summary>
        ''' Returns ShortDescription, or an empty string when it is Nothing, since String.Format
        ''' writes Nothing as empty.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", Me.ShortDescription)
        End Function


        ''' <summary>
        ''' These Overloads members hide any same-named base members. Code holding a base-type
        ''' reference reads the base values, not these.
        ''' </summary>
        <MaxRangeDecimal(12, 0)>
        Public Overloads Property LifeCycle As Decimal?

        Public Overloads Property Active As NullableBool

        Public Overloads Property AllowModify As AllowModify

        Public Overloads Property StatusDescription As String

        ''' <summary>
        ''' Status and LifecycleVersion together make up IDTOWithLifecycle.
        ''' </summary>
        Public Overloads Property Status As Decimal? Implements IDTOWithLifecycle.Status


        ''' <summary>
        ''' Non-nullable, so an unassigned DTO reports 0 through IAssignableToWorkspaceDTO.
        ''' </summary>
        Public Overloads Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID


    End Class

    ''' <summary>
    ''' Small summary of a template. It does not inherit the header, so none of its validation
    ''' limits apply here. Version is a plain property, not ObjectVersion.
    ''' </summary>
    Public Class AssignableRequestTemplateDTO
        Inherits BaseDTO

        Public Property ID As Decimal?
        Public Property Version As Decimal?
        Public Property Description As String
        ''' <summary>
        ''' Non-nullable, so 0 both when there are no requests and when the value was never filled.
        ''' </summary>
        Public Property ExistingRequests As Decimal
        Public Property ShortDescription As String

    End Class

End Namespace
