' Defines two data-transfer classes for one specification. The header holds identity, version,
' lifecycle, context keys and audit fields, and the full class inherits it, adding material,
' attributes, info fields, info cards, access rights, plants, contexts and approvals.
' EvaluateNestedTypes turns the lazily typed collections into lists and recurses into each info
' card. Several header properties also answer interface members under other names, so code using
' an interface and code using the class read the same stored value. YAXLib attributes control how
' members are written to and read from XML.
Option Strict On

Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports YAXLib

Namespace Belmebex.Model

    Public Class SpecificationFullDTO
        Inherits SpecificationHeaderDTO
        Implements IHasInfocardsAndAttributes
        Implements IEnumeratorEvaluator

        Public Property Material As MaterialDTO
        ''' <summary>
        ''' MaterialAttributes, Plants, Contexts and ConfigApprovals start as empty lists, so they
        ''' can be enumerated without a null check. Attributes, InfoFields and InfoCards have no
        ''' default and may be Nothing.
        ''' </summary>
        Public Property MaterialAttributes As IEnumerable(Of AttributeDTO) = New List(Of AttributeDTO)

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasInfocardsAndAttributes.Attributes

        ''' <summary>
        ''' The declared type is an interface, so YAXLib is told to build a List(Of InfoFieldDTO)
        ''' when it deserializes this member.
        ''' </summary>
        <YAXDeserializeInto(GetType(List(Of InfoFieldDTO)))>
        Public Property InfoFields As IEnumerable(Of InfoFieldDTO)

        ''' <summary>
        ''' Each access right is serialized recursively in an element named AccessRight.
        ''' </summary>
        <YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
        <PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)

        Public Property InfoCards As IEnumerable(Of InfoCardFullDTO) Implements IHasInfocardsAndAttributes.InfoCards

        Public Property Plants As IEnumerable(Of LocationHeaderDTO) = New List(Of LocationHeaderDTO)

        Public Property Contexts As IEnumerable(Of SpecificationContextDTO) = New List(Of SpecificationContextDTO)
        Public Property ConfigApprovals As IEnumerable(Of ApprovalStatusInfo) = New List(Of ApprovalStatusInfo)

        ''' <summary>
        ''' YAXLib neither writes nor reads TransactionId.
        ''' </summary>
        <YAXDontSerialize>
        <PreventCustomExport>
        Public Property TransactionId As Long

        ''' <summary>
        ''' ToList replaces a deferred sequence with a list, so later enumerations do not run the
        ''' query again. InfoCards is turned into a list before its loop, so the cards whose
        ''' EvaluateNestedTypes runs are the same cards that stay stored. If the loop ran over a
        ''' deferred query, a later enumeration could produce fresh, unevaluated cards. Collections
        ''' left as Nothing are skipped, and Material and the collections with defaults are not
        ''' touched here.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If (Attributes IsNot Nothing) Then
                Attributes = Attributes.ToList
            End If

            If InfoFields IsNot Nothing Then InfoFields = InfoFields.ToList

            If InfoCards IsNot Nothing Then
                InfoCards = InfoCards.ToList
                For Each i In InfoCards
                    i.EvaluateNestedTypes()
                Next
            End If

        End Sub

    End Class

    Public Class SpecificationHeaderDTO
        Inherits HasComputedAllowModify
        Implements IHasId
        Implements IDTOWithLifecycle
        Implements IHasSpecification
        Implements IAssignableToWorkspaceDTO
        Implements ISupportsCodeMask

        ''' <summary>
        ''' The same value also serves as IHasSpecification.SpecId.
        ''' </summary>
        Public Property ID As Decimal? Implements IHasId.ID, IHasSpecification.SpecId
        ''' <summary>
        ''' SpecificationValue also serves as ISupportsCodeMask.CodeMask.
        ''' </summary>
        Public Property SpecificationValue As String Implements IHasSpecification.SpecificationValue, ISupportsCodeMask.CodeMask
        Public Property Version As Decimal? Implements IHasSpecification.Version
        Public Property Description As String
        Public Property FrameShortDescription As String
        Public Property FrameDescription As String
        Public Property LastStatusChange As DateTimeOffset?
        Public Property CreatedBy As Decimal
        <UserName>
        Public Property CreatedByUserName As String
        Public Property CreatedOn As DateTimeOffset?
        Public Property FrameId As Decimal
        Public Property FrameVersion As Decimal
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        Public Property LifeCycleDescription As String
        <MaxLength(255)>
        Public Property StatusStyle1 As String
        Public Property Comment As String
        Public Property LastComment As String

        Public Property SP_Type As Decimal

        ''' <summary>
        ''' TemplateId is private and can be reached only through ISupportsCodeMask, and it is
        ''' backed by SP_Type. Setting it to Nothing stores 0 through GetValueOrDefault, and a later
        ''' read returns 0 rather than Nothing.
        ''' </summary>
        Private Property TemplateId As Decimal? Implements ISupportsCodeMask.TemplateId
            Get
                Return New Decimal?(SP_Type)
            End Get
            Set(value As Decimal?)
                SP_Type = value.GetValueOrDefault()
            End Set
        End Property

        ''' <summary>
        ''' Like TemplateId, this version can be reached only through ISupportsCodeMask.
        ''' </summary>
        Private Property SP_Version As Decimal? Implements ISupportsCodeMask.TemplateVersion
        Public Property TemplateShortDescription As String Implements ISupportsCodeMask.TemplateShortDescription

        Public Property EffectiveFrom As DateTimeOffset?
        Public Property EffectiveTill As DateTimeOffset?
        Public Property MaterialId As Decimal
        Public Property MaterialBaseUnit As String
        Public Property MaterialBaseToUnit As String
        Public Property AllowAnyInfoProfile As NullableBool
        Public Property Context As Decimal
        Public Property IsPhantom As Boolean

        ''' <summary>
        ''' The getter always returns ObjectType.Specification, and the setter throws away any
        ''' assigned value.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                Return ObjectType.Specification
            End Get
            Set
            End Set
        End Property

        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
        Public Property ModifyReason As String

        ''' <summary>
        ''' HasComments looks only at ModifyReason, not at Comment or LastComment. For example, a
        ''' ModifyReason of "" gives False, while any non-empty text gives True.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(ModifyReason)
            End Get
        End Property

        ''' <summary>
        ''' New instances start with PreActiveStatus set to True.
        ''' </summary>
        Public Property PreActiveStatus As Boolean = True

        ''' <summary>
        ''' These two are public fields, not properties.
        ''' </summary>
        Public IsPendingApproval As Boolean
        Public CanEditApproval As Boolean

        Public Property PEDLow As DateTimeOffset?
        Public Property PEDHigh As DateTimeOffset?

        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As Decimal?

        ''' <summary>
        ''' Shadows redeclares the base AllowModify in this class. Both the getter and the setter
        ''' forward to the base property, so both declarations share one stored value.
        ''' </summary>
        Public Shadows Property AllowModify As AllowModify
            Get
                Return MyBase.AllowModify
            End Get
            Set(value As AllowModify)
                MyBase.AllowModify = value
            End Set
        End Property

        Public Property StatusDescription As String

        Public Property Active As NullableBool

        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

        Public Property ContextDescription As String
        ''' <summary>
        ''' Each context key and each key description has a MaxLength of 40 characters.
        ''' </summary>
        <MaxLength(40)>
        Public Property ContextKey1 As String
        <MaxLength(40)>
        Public Property ContextKey2 As String
        <MaxLength(40)>
        Public Property ContextKey3 As String
        <MaxLength(40)>
        Public Property ContextKey4 As String
        <MaxLength(40)>
        Public Property ContextKey5 As String
        <MaxLength(40)>
        Public Property ContextKey1Description As String
        <MaxLength(40)>
        Public Property ContextKey2Description As String
        <MaxLength(40)>
        Public Property ContextKey3Description As String
        <MaxLength(40)>
        Public Property ContextKey4Description As String
        <MaxLength(40)>
        Public Property ContextKey5Description As String

        Public Property Information As String

        ''' <summary>
        ''' HasDocumentsInInfofield is left out of YAXLib serialization and starts as False.
        ''' </summary>
        <YAXDontSerialize>
        Public Property HasDocumentsInInfofield As Boolean = False

        Public Property Level As String

        ''' <summary>
        ''' IsFromExternalSystem is a nullable Boolean, so Nothing is kept apart from False.
        ''' </summary>
        Public Property IsFromExternalSystem As Boolean?
    End Class

End Namespace
