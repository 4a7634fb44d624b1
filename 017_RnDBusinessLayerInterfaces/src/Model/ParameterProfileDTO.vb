' Data transfer objects for parameter profiles, mixed parameter groups and pivot tables, whose
' property attributes declare validation limits and compare or export behaviour. The header DTO
' holds scalar, versioning, lifecycle and workspace fields. The full DTO inherits it and adds
' related collections, which EvaluateNestedTypes turns into lists. Mixed groups and pivot tables
' are standalone shapes that hold parameter and sample data.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities


Namespace Model
    <HasUpshotModel("Validation.ParameterProfile")>
    Public Class ParameterProfileHeaderDTO
        Inherits ContextKeysWithAllowModifyDTO
        Implements IDTOWithLifecycle
        Implements ISupportsVersioning
        Implements IAssignableToWorkspaceDTO


#Region "Properties and Members"
        ''' <summary>
        ''' Required fails while ObjectId is Nothing, and IgnoreCompareAttribute marks it to be
        ''' skipped when instances are compared.
        ''' </summary>
        <IgnoreCompareAttribute> _
        <Required()> _
        <MaxRangeDecimal(12)> _
        Public Property ObjectId As Nullable(Of Decimal) Implements ISupportsVersioning.ObjectId

        ''' <summary>
        ''' ObjectVersion is also required, and GetIdentifier shows it next to ShortDescription to
        ''' tell versions of one profile apart.
        ''' </summary>
        <Required()> _
        <MaxRangeDecimal(12, 4)> _
        Public Property ObjectVersion As Nullable(Of Decimal) Implements ISupportsVersioning.ObjectVersion

        <MaxRangeDecimal(3)> _
        Public Property Delay As Nullable(Of Decimal)

        Public Property DelayUnit As DelayUnit

        Public Property FrequencyType As FrequencyType

        <MaxRangeDecimal(5)> _
        Public Property FrequencyValue As Decimal

        <MaxLength(20)> _
        Public Property FrequencyUnit As String

        Public Property InvertFrequency As NullableBool

        Public Property LastScheduled As Nullable(Of DateTimeOffset)

        <MaxLength(80)> _
        Public Property Description As String

        <MaxRangeDecimal(5)> _
        Public Property Sequence As Decimal

        <PreventCustomExport()> _
        Public Property LogHistory As NullableBool

        <MaxRangeDecimal(12, 4)> _
        Public Property LifecycleVersion As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion

        <MaxLength(40)> _
        Public Property LifeCycleDescription As String

        Public Property EffectiveFrom As Nullable(Of DateTimeOffset)

        Public Property EffectiveTill As Nullable(Of DateTimeOffset)

        <MaxLength(40)> _
        Public Property Format As String

        Public Property AllowAnyParameter As NullableBool

        Public Property IsTemplate As NullableBool

        Public Property ConfirmAssignment As NullableBool

        Public Property NeverCreateMethods As NullableBool

        <MaxRangeDecimal(12, 0)> _
        Public Property SampleLifeCycleID As Nullable(Of Decimal)

        <MaxLength(20)> _
        Public Property ShortDescription As String

        <MaxLength(255)> _
        Public Property StatusStyle1 As String

        Public Property InheritAttribute As ThreeState

        Public Property LastComment As String

        ''' <summary>
        ''' Derived from LastComment alone, so a comment made only of spaces still counts as
        ''' present, while Nothing or "" gives False.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.LastComment)
            End Get
        End Property

        ''' <summary>
        ''' Always ParameterProfileTemplates, whatever IsTemplate holds, so every instance reports
        ''' the same versioning object type.
        ''' </summary>
        Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.ParameterProfileTemplates
            End Get
        End Property
#End Region

        ''' <summary>
        ''' String.Format writes Nothing as an empty string: ShortDescription "pH" with
        ''' ObjectVersion 2 gives "PP: pH Version: 2.", and a missing version gives "PP: pH Version:
        ''' .".
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("PP: {0} Version: {1}.", Me.ShortDescription, ObjectVersion)
        End Function

        ''' <summary>
        ''' Returns ShortDescription unchanged, which is Nothing when that property was never set.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.ShortDescription
        End Function

        <MaxRangeDecimal(12, 0)> _
        Public Property LifeCycle As Nullable(Of Decimal)

        Public Property StatusDescription As String

        Public Property Status As Nullable(Of Decimal) Implements IDTOWithLifecycle.Status

        Public Property Active As NullableBool

        Public Property AllowModify As AllowModify

        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
    End Class

    ''' <summary>
    ''' Adds the profile's access rights, attributes, parameter definitions and translations to the
    ''' header fields. Attributes and ParameterDefinitions are declared as IEnumerable, so they may
    ''' hold deferred queries until EvaluateNestedTypes runs.
    ''' </summary>
    Public Class ParameterProfileFullDTO
        Inherits ParameterProfileHeaderDTO
        Implements IConfigurationalDTOWithTranslations
        Implements IEnumeratorEvaluator


#Region "Navigation properties"

        <PreventCustomExportAttribute()> _
        Public Property AccessRights As List(Of AccessRightDTO)


        Public Property Attributes As IEnumerable(Of AttributeDTO)

        Public Property ParameterDefinitions As IEnumerable(Of ParameterProfileParameterDefinitionFullDTO)

        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        ''' <summary>
        ''' ToList runs any deferred query behind each collection once and stores the results as a
        ''' List, so later reads enumerate that snapshot and do not run the query again. Null
        ''' collections stay Nothing, and AccessRights and Translations are left alone because they
        ''' are already lists.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Attributes IsNot Nothing Then
                Attributes = Attributes.ToList
            End If

            If ParameterDefinitions IsNot Nothing Then
                ParameterDefinitions = ParameterDefinitions.ToList()
            End If
        End Sub
#End Region

    End Class

    Public Class MixedParameterGroupDTO
        Inherits ContextKeysWithAllowModifyDTO

        ''' <summary>
        ''' Sample and ParameterGroup are both marked IgnoreCompareAttribute, and ParameterGroup
        ''' together with ParameterGroupNode decides IsDefinition.
        ''' </summary>
        <IgnoreCompareAttribute> _
        Public Property Sample As Nullable(Of Decimal)

        <IgnoreCompareAttribute> _
        Public Property ParameterGroup As Nullable(Of Decimal)

        Public Property ParameterGroupNode As Nullable(Of Decimal)

        Public Property ParameterProfileId As Nullable(Of Decimal)

        Public Property ParameterProfileVersion As Nullable(Of Decimal)

        Public Property Position As Integer

        Public Property ConfirmAssign As NullableBool

        Public Property StatusStyle1 As String

        Public Property Description As String

        Public Property ShortDescription As String

        ''' <summary>
        ''' Example with ParameterGroup Nothing gives True. ParameterGroup 5 with ParameterGroupNode
        ''' Nothing gives True. ParameterGroup 5 with ParameterGroupNode 7 gives False, so only a
        ''' group that has both values counts as a non-definition.
        ''' </summary>
        Public ReadOnly Property IsDefinition As Boolean
            Get
                If ParameterGroup.HasValue Then
                    Return Not ParameterGroupNode.HasValue
                Else
                    Return True
                End If
            End Get
        End Property

        Public Property Parameters As List(Of MixedParameterDTO)

    End Class

    ''' <summary>
    ''' Groups samples for pivot display. The two dictionaries map a Decimal key to the parameters
    ''' and the parameter groups listed for that key.
    ''' </summary>
    Public Class PivotTableDTO
        Inherits BaseDTO


        Public Property Request As Nullable(Of Decimal)

        Public Property Samples As ICollection(Of SampleFullDTO)

        ''' <summary>
        ''' NrSamples is set on its own and is not worked out from Samples in this class.
        ''' </summary>
        Public Property NrSamples As Integer

        Public Property SampleParameterAssociation As Dictionary(Of Decimal, IEnumerable(Of ParameterFullDTO))

        Public Property SampleParameterGroupAssociation As Dictionary(Of Decimal, IEnumerable(Of ParameterGroupFullDTO))
    End Class
End Namespace
