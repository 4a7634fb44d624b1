' Defines the attribute data-transfer object and three lighter record classes built from a subset
' of its fields. AttributeDTO extends ContextKeysDTO and maps several of its own properties onto
' interface members, so code working through an interface reads the same backing value. It carries
' identity and versioning, links to a primary and a secondary parent, the value text,
' descriptions, lifecycle state, unit and format, comments and translations. Length and range
' attributes on individual properties declare the limits each field accepts.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports YAXLib

Namespace Model

    ''' <summary>
    ''' YAXLib serializes this class under the XML element name "Attribute" rather than the class
    ''' name.
    ''' </summary>
    <YAXSerializeAs("Attribute")>
    Public Class AttributeDTO
        Inherits ContextKeysDTO
        Implements IDTOWithLifecycle, IHasSample, IHasRequest, ISupportsVersioning, RnD.Common.Interfaces.IAssignableToWorkspaceDTO, RnD.Common.Interfaces.IHasComment, IConfigurationalDTOWithTranslations, RnD.Common.Interfaces.IHasUnitAndFormat, RnD.Common.Interfaces.IHasId
#Region "Properties"
        ''' <summary>
        ''' ParentId implements both IHasSample.SampleId and IHasRequest.RequestId, so setting it
        ''' through either interface changes the same value. It is excluded from comparison, as are
        ''' ParentVersion, SecondaryParentId and Sequence; SecondaryParentVersion is still compared.
        ''' </summary>
        <Global.RnD.Common.Attributes.IgnoreCompareAttribute>
        <MaxRangeDecimal(12, 4)>
        Property ParentId As Nullable(Of Decimal) Implements IHasSample.SampleId, IHasRequest.RequestId

        <Global.RnD.Common.Attributes.IgnoreCompareAttribute>
        <MaxRangeDecimal(12, 4)>
        Property ParentVersion As Nullable(Of Decimal)

        <Global.RnD.Common.Attributes.IgnoreCompareAttribute>
        <MaxRangeDecimal(12, 4)>
        Property SecondaryParentId As Nullable(Of Decimal)

        <MaxRangeDecimal(12, 4)>
        Property SecondaryParentVersion As Nullable(Of Decimal)

        ''' <summary>
        ''' ID backs both ISupportsVersioning.ObjectId and IHasId.ID, so versioning code and
        ''' id-based lookups see one value.
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Property ID As Nullable(Of Decimal) Implements ISupportsVersioning.ObjectId, RnD.Common.Interfaces.IHasId.ID

        <MaxRangeDecimal(12, 4)>
        Property [ObjectVersion] As Nullable(Of Decimal) Implements ISupportsVersioning.ObjectVersion

        ''' <summary>
        ''' Value and OriginalValue share the DataAnnotations 2000-character limit, so a value that
        ''' fits one also fits the other.
        ''' </summary>
        <MaxLength(2000)>
        Property Value As String

        <MaxLength(2000)>
        Property OriginalValue As String

        <Global.RnD.Common.Attributes.IgnoreCompareAttribute>
        <MaxRangeDecimal(5)>
        Property Sequence As Nullable(Of Decimal)

        Property SecondaryParentSequence As Nullable(Of Decimal)
        Property ParameterGroup As Nullable(Of Decimal)
        Property ParameterGroupNode As Nullable(Of Decimal)
        Property Parameter As Nullable(Of Decimal)
        Property ParameterNode As Nullable(Of Decimal)

        <MaxLength(80)>
        Property Description As String

        <MaxLength(20)>
        Property ShortDescription As String

        Property IsProtected As ThreeState
        Property IsSingleValued As NullableBool
        Property AllowsNewValues As NullableBool
        Property IsStoredInDb As String
        Property InheritAttributes As ThreeState
        Property RunMode As String
        Property Service As String
        Property CfValue As String

        <MaxLength(255)>
        Property StatusStyle1 As String

        <MaxLength(2000)>
        Property DefaultValue As String

        Property EffectiveFrom As Nullable(Of DateTimeOffset)
        Property EffectiveTill As Nullable(Of DateTimeOffset)

        <MaxRangeDecimal(12)>
        Property LifeCycle As Nullable(Of Decimal)

        <MaxRangeDecimal(12, 4)>
        Property LifecycleVersion As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion

        Property LifeCycleDescription As String

        <Global.RnD.Common.Attributes.PreventCustomExportAttribute>
        Property LogHistory As NullableBool

        Property Unit As String Implements Global.RnD.Common.Interfaces.IHasUnitAndFormat.Unit
        Property Format As String Implements Global.RnD.Common.Interfaces.IHasUnitAndFormat.Format
        Property LookUpPtr As String
        Property ValueList As ValueList(Of ValueListBaseDTO)
        Property ValueListType As ValueListType
        Property SqlValue As String
#Region "IHasComment"
        Property Comment As String Implements Global.RnD.Common.Interfaces.IHasComment.Comment
        Property CommentRequired As NullableBool
        Property LastComment As String
        ''' <summary>
        ''' HasComments looks only at LastComment, not Comment, and returns False when LastComment
        ''' is Nothing or empty.
        ''' </summary>
        ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(LastComment)
            End Get
        End Property
#End Region
        ''' <summary>
        ''' The versioning object type is fixed to Attribute and has no setter, so every instance
        ''' reports the same type.
        ''' </summary>
        ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
            Get
                Return Global.RnD.Common.Enums.ObjectType.Attribute
            End Get
        End Property

#Region "IConfigurationalDTOWithTranslations"
        Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
        Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
#End Region

#Region "IDTOWithLifecycle"
        Property Status As Decimal? Implements IDTOWithLifecycle.Status
        ''' <summary>
        ''' Active is tagged as a lookup reference of the NullableBool kind, unlike the other
        ''' NullableBool properties in this class.
        ''' </summary>
        <LookupReference(ReferenceLookupTypeEnum.NullableBool)>
        Property Active As NullableBool
        Property AllowModify As AllowModify
        Property StatusDescription As String
#End Region

        Property ParentNode As Decimal
        ''' <summary>
        ''' UNIQUE_ID is a non-nullable Decimal for workspace assignment, so it reads as 0 when
        ''' never set, whereas ID stays Nothing.
        ''' </summary>
        Property UNIQUE_ID As Decimal Implements RnD.Common.Interfaces.IAssignableToWorkspaceDTO.UNIQUE_ID
#End Region
        ''' <summary>
        ''' Overrides the ContextKeysDTO identifier using only ShortDescription. For example, "PH"
        ''' gives "AuShortDesc: PH.", and Nothing gives "AuShortDesc: ." because String.Format
        ''' writes a null argument as empty.
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("AuShortDesc: {0}.", ShortDescription)
        End Function

        ''' <summary>
        ''' Returns ShortDescription, or an empty string when it is Nothing, because String.Format
        ''' turns a null argument into empty text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", ShortDescription)
        End Function
    End Class

    ''' <summary>
    ''' Carries only the keys needed for a task; ID is a String here, not the Decimal used by
    ''' AttributeDTO.
    ''' </summary>
    Public Class AttributeForTaskKeysDTO
        Property ValueListType As ValueListType
        Property Version As Nullable(Of Decimal)
        Property ID As String
        Property ShortDescription As String
    End Class

    Public Class AttributeValueListDTO
        Property ID As Nullable(Of Decimal)
        Property Description As String
    End Class

    ''' <summary>
    ''' All fields except Description are non-nullable Decimals, so unset numbers read as 0 rather
    ''' than Nothing.
    ''' </summary>
    Public Class DynamicAttributeDTO
        Property ID As Decimal
        Property Description As String
        Property Sequence As Decimal
        Property ParentVersion As Decimal
    End Class

End Namespace
