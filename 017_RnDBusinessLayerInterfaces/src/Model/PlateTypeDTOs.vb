' Defines the data shapes for plate types and for requests that can be assigned to plates.
' PlateTypeHeaderDTO holds a plate type's scalar settings and the ID, version, lifecycle and
' workspace keys that its interfaces expose. PlateTypeFullDTO adds attributes, well definitions,
' info profiles, access rights and translations. Call EvaluateNestedTypes on a full DTO to turn
' its nested sequences into concrete lists before relying on them. The remaining classes hold
' plain values: a price type, wrappers for a single ID, and request types grouped with their
' requests.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utilities

Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Model

    Public Class PlateTypeHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle, IHasId, ISupportsVersioning, IAssignableToWorkspaceDTO

#Region "Properties"

        ''' <summary>
        ''' Shadows hides any inherited ID by name. This one property answers both IHasId.ID and
        ''' ISupportsVersioning.ObjectId, so both interfaces report the same value.
        ''' </summary>
        Public Shadows Property ID As Decimal? Implements IHasId.ID, ISupportsVersioning.ObjectId

        Private _Version As Decimal?
        Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion
            Get
                Return _Version
            End Get
            Set(value As Decimal?)
                _Version = value
            End Set
        End Property

        ''' <summary>
        ''' There is no setter, so every instance reports PlateType whatever data it holds.
        ''' </summary>
        Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.PlateType
            End Get
        End Property
        Public Property ShortDescription As String
        Public Property EffectiveFrom As DateTimeOffset?
        Public Property EffectiveTill As DateTimeOffset?
        Public Property Description As String
        Public Property DescriptionDocument As String
        Public Property DescriptionDocumentVersion As Decimal?
        Public Property MinRows As Decimal
        Public Property MaxRows As Decimal
        Public Property MaxColumns As Decimal
        Public Property PlateCodeMask As String
        Public Property PlateCodeMaskVersion As Decimal?
        Public Property PlateLifeCycle As Decimal?
        Public Property PlateLifeCycleVersion As Decimal?
        Public Property InheritAttribute As ThreeState
        Public Property ModifyReason As String
        ''' <summary>
        ''' Computed on each read and never stored. It is True only when ModifyReason has at least
        ''' one character, so both Nothing and an empty string give False.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(ModifyReason)
            End Get
        End Property

        Public Property PlateTypeClass As String

        Public Property LogHistory As NullableBool
        Public Property LifeCycleDescription As String

        Private _LifeCycleVersion As Decimal?
        ''' <summary>
        ''' Backed by its own field and exposed through IDTOWithLifecycle. PlateLifeCycleVersion and
        ''' LifeCycle are separate properties that no interface maps.
        ''' </summary>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
            Get
                Return _LifeCycleVersion
            End Get
            Set(value As Decimal?)
                _LifeCycleVersion = value
            End Set
        End Property

        Public Property StatusStyle1 As String
        Public Property RunMode As NullableBool

        Public Property AllowAnyInfoProfile As NullableBool

        Public Property WellAssignmentLayout As Decimal?
        ''' <summary>
        ''' The layout version properties are non-nullable Decimals. They read 0 when unset, even
        ''' when the matching layout ID is Nothing.
        ''' </summary>
        Public Property WellAssignmentLayoutVersion As Decimal
        Public Property WellDataEntryLayout As Decimal?
        Public Property WellDataEntryLayoutVersion As Decimal
        Public Property WellValidationLayout As Decimal?
        Public Property WellValidationLayoutVersion As Decimal

        Public Property PlateHeaderCF As String
        Public Property FillingPatternCF As String
        Public Property ResultValidationCF As String

        ''' <summary>
        ''' String.Format renders a null ShortDescription as an empty string, so this returns ""
        ''' rather than Nothing in that case.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", Me.ShortDescription)
        End Function

        Public Property LifeCycle As Decimal?
        Public Property Active As NullableBool
        ''' <summary>
        ''' Because it is declared Overloads with no parameters, it hides an inherited AllowModify
        ''' with the same signature rather than overriding it. Code that reaches the object through
        ''' the base type sees the base member.
        ''' </summary>
        Public Overloads Property AllowModify As AllowModify

        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

#End Region ' Properties

    End Class

    Public Class PlateTypeFullDTO
        Inherits PlateTypeHeaderDTO
        Implements IConfigurationalDTOWithTranslations, IHasAttributes, IEnumeratorEvaluator

#Region "Properties"


        Public Property Attributes As IEnumerable(Of AttributeDTO) _
            Implements IHasAttributes.Attributes

        ''' <summary>
        ''' Assigned to a plate header in get request when deep parameter equals true 
        '''(parameter in get request => PlateTypes?$skip=0&$top=50&$count=true&$deep=true)
        ''' </summary>
        Public Overloads Property WellDefinitions As IEnumerable(Of PlateTypeWellDTO)
        Public Property AccessRights As List(Of AccessRightDTO)

        Public Property Translations As List(Of TranslationDTO) _
            Implements IConfigurationalDTOWithTranslations.Translations

        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        Public Overloads Property InfoProfiles As IEnumerable(Of PlateTypeInfoProfileFullDTO)
        ''' <summary>
        ''' Each non-null sequence is replaced with a List built by ToList. A deferred query
        ''' therefore runs once, and later reads see that fixed result instead of running it again.
        ''' A property that is Nothing stays Nothing. AccessRights, Translations and
        ''' LocalizableProperties are already typed as lists and are left untouched.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Attributes IsNot Nothing Then Attributes = Attributes.ToList()
            If InfoProfiles IsNot Nothing Then InfoProfiles = InfoProfiles.ToList()
            If WellDefinitions IsNot Nothing Then WellDefinitions = WellDefinitions.ToList()

        End Sub


#End Region ' Properties

    End Class

    Public Class PriceTypeDTO
        Implements IBaseDTO

#Region "Properties"


        Public Property ID As Decimal
        Public Property Behaviour As PriceBehaviour
        Public Property Description As String
        Public Property TypeName As String Implements IBaseDTO.TypeName
#End Region

    End Class

    ''' <summary>
    ''' Holds one nullable request ID, which stays Nothing until it is set.
    ''' </summary>
    Public Class RequestKeys

#Region "Properties"

        Public Property RequestId As Decimal?

#End Region

    End Class

    ''' <summary>
    ''' Holds one nullable sample ID, which stays Nothing until it is set.
    ''' </summary>
    Public Class SampleKeys

#Region "Properties"

        Public Property SampleId As Decimal?

#End Region

    End Class

    Public Class RequestTypeForPlateDTO
#Region "Properties"

        Public Property Id As Decimal
        Public Property Version As Decimal
        Public Property ShortDescription As String
        Public Property Description As String
        ''' <summary>
        ''' These are the requests nested under this particular request type.
        ''' </summary>
        Public Property Requests As List(Of RequestForPlateAssignmentDTO)

#End Region

    End Class
    Public Class RequestForPlateAssignmentDTO

#Region "Properties"

        Public Property Id As Decimal
        Public Property ShortDescription As String
        Public Property RequestTypeShortDescription As String
        Public Property Status As String

#End Region

    End Class

    ''' <summary>
    ''' Holds a flat request list next to the request types. Each request type can also carry its
    ''' own Requests list, and nothing here keeps the two in step.
    ''' </summary>
    Public Class RequestsAndRequestTypes

#Region "Properties"

        Public Property Requests As List(Of RequestForPlateAssignmentDTO)
        Public Property RequestTypes As List(Of RequestTypeForPlateDTO)

#End Region ' Properties
    End Class

End Namespace
