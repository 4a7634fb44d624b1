' Defines data transfer objects for documents and their change history, serialized with YAXLib.
' DocumentHeaderDTO holds a document's metadata and implements the id, attribute, lifecycle and
' nested-type evaluation interfaces. DocumentDTO adds the raw content bytes, and
' AssignedDocumentDTO adds a historic flag on top of that. HistoryDTO stands apart and records one
' logged change. Property attributes mark size limits and exclusions from validation or custom
' export.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports YAXLib

Namespace Model

    ''' <summary>
    ''' YAXLib writes this class under the element name Document instead of the class name.
    ''' </summary>
    <YAXSerializeAs("Document")>
    Public Class DocumentHeaderDTO
        Inherits BaseDTO
        Implements IEnumeratorEvaluator, IHasAttributes, IHasId, IDTOWithLifecycle

        Public Property ID As Nullable(Of [Decimal]) Implements IHasId.ID
        Public Property Version As Nullable(Of [Decimal])
        Public Property EffectiveFrom As Nullable(Of DateTimeOffset)
        Public Property EffectiveTill As Nullable(Of DateTimeOffset)
        Public Property Name As String
        Public Property Description As String
        Public Property CreationDate As Nullable(Of DateTimeOffset)
        Public Property CreatedBy As Nullable(Of [Decimal])
        <UserName> Public Property CreatedByUsername As String
        Public Property LastModified As Nullable(Of DateTimeOffset)
        Public Property ToolTip As String
        Public Property Url As String
        Public Property LastCheckoutBy As Nullable(Of [Decimal])
        Public Property LastCheckoutUrl As String
        Public Property CheckedOut As String
        Public Property LastComment As String
        Public Property Comment As String
        Public ReadOnly Property ObjectType As ObjectType
            Get
                ' Has no setter and is not overridable, so this value is the same for DocumentDTO
                ' and AssignedDocumentDTO too.
                Return ObjectType.Document
            End Get
        End Property
        Public ReadOnly Property HasComments As Boolean
            Get
                ' Looks only at LastComment, not Comment, so a pending Comment alone leaves this
                ' False; both Nothing and "" give False.
                Return Not String.IsNullOrEmpty(LastComment)
            End Get
        End Property
        Public Property DocumentClass As String
        Public Property DocumentTypeId As Nullable(Of [Decimal])
        Public Property DocumentType As DocumentTypeDTO
        Public Property FileTypeId As Nullable(Of [Decimal])
        Public Property FileType As FileTypeDTO
        ''' <summary>
        ''' TransactionId, LogHistory and AccessRights carry PreventCustomExport and are the
        ''' properties here kept out of custom export.
        ''' </summary>
        <PreventCustomExport> Public Property TransactionId As Nullable(Of [Decimal])
        Public Property StatusStyle1 As String
        Public Property LifeCycle As Nullable(Of [Decimal])
        <MaxRangeDecimal(12, 0)> Public Property LifecycleVersion As Nullable(Of [Decimal]) Implements IDTOWithLifecycle.LifecycleVersion
        Public Property LifeCycleDescription As String
        <PreventCustomExport> Public Property LogHistory As NullableBool
        Public Property ShortDescription As String
        <PreventCustomExport> Public Property AccessRights As List(Of AccessRightDTO)
        Public Property DataHash As String
        ''' <summary>
        ''' ShortDescription is passed as a format argument, so any braces in it are kept as plain
        ''' text.
        ''' </summary>
        Public Overrides Function ToString() As String
            ' A Nothing ShortDescription is formatted as an empty string, so the result is never
            ' Nothing.
            Return String.Format("{0}", ShortDescription)
        End Function
        ''' <summary>
        ''' Copies Attributes into a List so that a deferred query runs once and later enumerations
        ''' see the same items. A Nothing collection is left as Nothing.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Attributes IsNot Nothing Then Attributes = Attributes.ToList()
        End Sub
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
        Public Property AllowModify As AllowModify
        Public Property Active As NullableBool
        Public Property Status As Nullable(Of [Decimal]) Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String

    End Class


    Public Class DocumentDTO
        Inherits DocumentHeaderDTO

        ''' <summary>
        ''' IgnoreValidation exempts the content bytes from validation, so only the metadata
        ''' inherited from the header is checked.
        ''' </summary>
        <IgnoreValidation> Public Property Data As Byte()

    End Class

    Public Class AssignedDocumentDTO
        Inherits DocumentDTO

        Public Property Historic As NullableBool

    End Class

    ''' <summary>
    ''' ID, Who, TrSeq and EvSeq are plain Decimals, so an unset value reads as 0, not Nothing;
    ''' LanguageId is the only nullable key.
    ''' </summary>
    Public Class HistoryDTO
        Inherits BaseDTO
        <MaxRangeDecimal(12, 0)>
        Public Property ID As [Decimal]
        <MaxRangeDecimal(12, 0)>
        Public Property Who As [Decimal]
        <MaxLength(255)>
        Public Property WhoDescription As String
        <MaxLength(60)>
        Public Property What As String
        <UserName>
        Public Property WhatDescription As String
        Public Property LogDate As DateTimeOffset
        <MaxLength(255)>
        Public Property Why As String
        <MaxRangeDecimal(38, 0)>
        Public Property TrSeq As [Decimal]
        <MaxRangeDecimal(38, 0)>
        Public Property EvSeq As [Decimal]
        Public Property WindowUser As String
        Public Property DetailsTable As String
        Public Property DetailsCount As [Decimal]
        Public Property LanguageId As Nullable(Of [Decimal])
        Public Property Language As String
    End Class


End Namespace
