' Holds one info field's configuration as a data transfer object: its identity and version, its
' place on an info card, display and format settings, lifecycle and status, comments, translations
' and linked configuration objects. ID is wired to both ISupportsVersioning.ObjectId and
' IHasId.ID, and ObjectVersion, LifecycleVersion, Status, PositionX/PositionY, Comment and
' UNIQUE_ID each back one interface member. Only HasComments, ObjectType, GetIdentifier and
' ToString compute anything, and none of them needs other members to be set or called first.
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Unilink

Namespace Model
    <HasUpshotModel("Validation.InfoField")>
    Public Class InfoFieldDTO : Inherits HasComputedAllowModify : Implements Interfaces.IDTOWithLifecycle, Interfaces.ISupportsVersioning, IHasPosition, IAssignableToWorkspaceDTO, IHasComment, Interfaces.IConfigurationalDTOWithTranslations, IHasId

        <IgnoreCompare>
            <MaxRangeDecimal(12)>
        Public Property [ParentId] As Decimal?

        <IgnoreCompare>
            <MaxRangeDecimal(12)>
        Public Property [ParentVersion] As Decimal?

        <IgnoreCompare>
            <MaxRangeDecimal(12)>
        Public Property [InfoCard] As Decimal?

        Public Property InfoCardVersion As Decimal?

        <IgnoreCompare>
            <MaxRangeDecimal(9)>
        Public Property [InfoCardNodeNumber] As Decimal?

        ''' <summary>
        ''' One property backs two interface members, so a value set through IHasId.ID is the same
        ''' value read through ISupportsVersioning.ObjectId.
        ''' </summary>
        Public Property ID As Decimal? Implements Interfaces.ISupportsVersioning.ObjectId, IHasId.ID
        ''' <summary>
        ''' DataAnnotations MaxLength caps this at 20 characters when the object is validated; this
        ''' value is also what ToString returns and what GetIdentifier puts after "IF:".
        ''' </summary>
        <MaxLength(20)>
        Public Property [ShortDescription] As String

        <IgnoreCompare>
            <MaxRangeDecimal(9)>
        Public Property InfoFieldNodeNumber As Decimal?

        <IgnoreCompare>
        Public Property TabIndexNumber As Decimal?

        <IgnoreCompare>
            <MaxRangeDecimal(12, 4)>
        Public Property ObjectVersion As Decimal? Implements Interfaces.ISupportsVersioning.ObjectVersion

        Public Property Align As String
        Public Property InfoFieldValue As String

        Public Property InfoFieldValueF As Double?

        <MaxLength(40)>
        <IgnoreCompare>
        Public Property Format As String
        ''' <summary>
        ''' These positions are non-nullable, unlike most numeric members here, so an unset position
        ''' reads as 0 rather than Nothing.
        ''' </summary>
        Public Property PositionX As Decimal Implements IHasPosition.PositionX
        Public Property PositionY As Decimal Implements IHasPosition.PositionY

        <IgnoreCompare>
        Public Property IsProtected As ThreeState

        <IgnoreCompare>
        Public Property IsMandatory As ThreeState

        <IgnoreCompare>
        Public Property IsHidden As ThreeState

        <MaxLength(40)>
        Public Property DisplayTitle As String

        ''' <summary>
        ''' YAXDontSerialize leaves DisplayLength out of YAXLib XML output, as with DisplayRows,
        ''' IsNewEntity and ValidationIsOverruled; after a YAXLib round trip these come back at
        ''' their defaults of 0 or False.
        ''' </summary>
        <YAXLib.YAXDontSerialize>
        <MaxRangeIntParser(4)>
        Public Property DisplayLength As Decimal

        Public Property DisplayType As DisplayType
        <YAXLib.YAXDontSerialize>
        <MaxRangeIntParser(4)>
        Public Property DisplayRows As Decimal

        <MaxRangeDecimal(2)>
        Public Property InfoFieldClass As String


        <PreventCustomExport>
        Public Property LogHistory As NullableBool

        <MaxRangeDecimal(12, 0)>
        <IgnoreCompare>
        Public Property [LifeCycle] As Decimal?

        <MaxRangeDecimal(12, 4)>
        <IgnoreCompare>
        Public Property LifecycleVersion As Decimal? Implements Interfaces.IDTOWithLifecycle.LifecycleVersion

        <MaxLength(40)>
        <IgnoreCompare>
        Public Property LifeCycleDescription As String

        <MaxRangeDecimal(12, 0)>
        Public Property SampleLifeCycleID As Decimal?

        Public Property LookUpPtr As LookUpPtrIE
        <MaxLength(255)>
        Public Property StatusStyle1 As String

        'Configuration Association

        Public Property Documents As List(Of DocumentDTO)
        Public Property DocumentHeaders As List(Of DocumentHeaderDTO)

        Public Property ValueList As ValueList(Of ValueListBaseDTO)

        <IgnoreCompare>
        Public Property SqlValue As String
        Public Property SqlMetaData As List(Of String)

        Public Property SpinInformation As SpinSpecificInformationDTO

        Public Property ParameterSpecSetGrid As PPSGGridFullDTO

        ''' <summary>
        ''' When object type is ObjectType.ParameterSpecification or ObjectType.ParameterSpecificationGroup
        ''' </summary>
        Public Property ReferencedObject As String
        Public Property ReferencedObjectType As ObjectType
        Public Property EffectiveFrom As DateTimeOffset?
        Public Property EffectiveTill As DateTimeOffset?

        Public Property DefaultValueType As DefaultValueType

        <IgnoreCompare>
        Public Property ValidationCF As String

        <MaxLength(255)>
        <IgnoreCompare>
        Public Property PostAction As String

        <IgnoreCompare>
        Public Property InheritAttribute As ThreeState

        Public Property Comment As String Implements IHasComment.Comment
        <IgnoreCompare>
        Public Property CommentRequired As NullableBool
        Public Property LastComment As String
        ''' <summary>
        ''' HasComments reads only LastComment, not Comment. Nothing or "" gives False; any other
        ''' value, even a single space, gives True, because IsNullOrEmpty does not trim.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(LastComment)
            End Get
        End Property
        ''' <summary>
        ''' This starts as False and is not serialized by YAXLib, so it must be set again after
        ''' deserializing.
        ''' </summary>
        <YAXLib.YAXDontSerialize>
        Public Property IsNewEntity As Boolean = False
        <YAXLib.YAXDontSerialize>
        Public Property ValidationIsOverruled As Boolean = False
        Public Property CalculationFormula As String

        Public Property Identifier As String
        ''' <summary>
        ''' Layout keys that 020's info card comparison matches info fields on.
        ''' </summary>
        Public Property BlockIdentifier As String
        Public Property ListOfValues As String
        Public Property Context As String
        Public Property IdentifierClassification As String
        ''' <summary>
        ''' This is fixed at ObjectType.InfoField for the versioning interface; it is separate from
        ''' ReferencedObjectType, which callers set freely.
        ''' </summary>
        Public ReadOnly Property ObjectType As ObjectType Implements Interfaces.ISupportsVersioning.ObjectType
            Get
                Return ObjectType.InfoField
            End Get
        End Property
        ''' <summary>
        ''' Builds a label from four values. InfoCard 5, InfoCardNodeNumber 2, ShortDescription "pH"
        ''' and InfoFieldNodeNumber 3 give "IC: 5 ICNode: 2 IF: pH IFNode: 3.". A Nullable with no
        ''' value is passed as Nothing, which String.Format writes as an empty string.
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("IC: {0} ICNode: {1} IF: {2} IFNode: {3}.", InfoCard, InfoCardNodeNumber, ShortDescription, InfoFieldNodeNumber)
        End Function
        ''' <summary>
        ''' Returns ShortDescription alone, or an empty string when it is Nothing, since
        ''' String.Format writes a null argument as empty.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", Me.ShortDescription)
        End Function

        <UnilinkCustomObjectMapper()>
        Public Property SpreadSheet As SpreadSheetDTO

        Public Property Translations As List(Of TranslationDTO) Implements Interfaces.IConfigurationalDTOWithTranslations.Translations
        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements Interfaces.IConfigurationalDTOWithTranslations.LocalizableProperties

        ''' <summary>
        ''' Overloads hides any base member with this name and signature, so code holding this
        ''' object through a HasComputedAllowModify reference reaches the base member, not this
        ''' property. The same applies to Active below.
        ''' </summary>
        <IgnoreCompare>
        Public Overloads Property AllowModify As AllowModify

        <IgnoreCompare>
        Public Overloads Property Active As NullableBool

        'Copy information property
        Public Property Status As Decimal? Implements Interfaces.IDTOWithLifecycle.Status
        Public Property StatusDescription As String
        ''' <summary>
        ''' This is non-nullable, so an object that was never assigned to a workspace reports 0
        ''' here.
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

        Public Property BillOfMaterial As BillOfMaterialFullDTO
        Public Property ComponentList As ComponentListFullDTO
        <MaxLength(50)>
        Public Property RadioButtonGroup As String

        Public Property LayoutDetails As IEnumerable(Of LayoutDetailDTO)

        Public Property LayoutId As Decimal?
    End Class

End Namespace
