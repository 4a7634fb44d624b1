' Holds the header data of a worksheet and serves several shared interfaces from the same
' properties. ID serves IHasId, CodeMask and the three template fields serve ISupportsCodeMask,
' and the execution start and end dates serve IDTOWithExecDates. UNIQUE_ID serves
' IAssignableToWorkspaceDTO, and the lifecycle version and status serve IDTOWithLifecycle, so code
' written against any of these interfaces reads and writes the same values. Two members are
' computed: HasComments from ModifyReason and ToString from CodeMask. ObjectType is fixed to
' Worksheet, and AllowModify is forwarded to the HasComputedAllowModify base.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model
    ''' <summary>
    ''' A representation of a Worksheet 
    ''' </summary>
    Public Class WorksheetHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle
        Implements IHasId
        Implements ISupportsCodeMask
        Implements IDTOWithExecDates
        Implements IAssignableToWorkspaceDTO

        ''' <summary>
        ''' Unlike the user profile header, ID is nullable here, so it can hold Nothing, and code
        ''' reading it through IHasId.ID must handle that.
        ''' </summary>
        Public Property ID As Nullable(Of Decimal) Implements IHasId.ID


        ''' <summary>
        ''' CodeMask is what ToString returns, and it is one of the ISupportsCodeMask members,
        ''' together with the template ID, short description and version below.
        ''' </summary>
        <IgnoreCompare>
        <MaxLength(20)>
        Public Property CodeMask() As String Implements ISupportsCodeMask.CodeMask

        <MaxLength(80)>
        Public Property Description() As String

        ''' <summary>
        ''' Date this worksheet was created
        ''' </summary>
        ''' <value>Value of the creation date </value>
        Public Property CreationDate() As Nullable(Of DateTimeOffset)

        <MaxRangeDecimal(12, 4)>
        Public Property TemplateId() As Nullable(Of Decimal) Implements ISupportsCodeMask.TemplateId

        <MaxLength(20)>
        Public Property TemplateShortDescription() As String Implements ISupportsCodeMask.TemplateShortDescription

        <MaxRangeDecimal(12, 4)>
        Public Property TemplateVersion() As Nullable(Of Decimal) Implements ISupportsCodeMask.TemplateVersion

        <MaxLength(255)>
        Public Property StatusStyle1() As String

        <MaxRangeDecimal(12)>
        Public Property CreatedBy() As Nullable(Of Decimal)

        ''' <summary>
        ''' The date the execution started
        ''' </summary>
        Public Property ExecutionStartDate() As Nullable(Of DateTimeOffset) Implements IDTOWithExecDates.ExecutionStartDate

        ''' <summary>
        ''' The date the execution finished
        ''' </summary>
        Public Property ExecutionEndDate() As Nullable(Of DateTimeOffset) Implements IDTOWithExecDates.ExecutionEndDate

        Public Property DueDate() As Nullable(Of DateTimeOffset)

        <MaxRangeDecimal(3)>
        Public Property Priority() As Nullable(Of Decimal)

        Public Property Date1() As Nullable(Of DateTimeOffset)
        Public Property Date2() As Nullable(Of DateTimeOffset)
        Public Property Date3() As Nullable(Of DateTimeOffset)
        Public Property Date4() As Nullable(Of DateTimeOffset)
        Public Property Date5() As Nullable(Of DateTimeOffset)

        <MaxRangeDecimal(12)>
        Public Property Responsible() As Nullable(Of Decimal)

        ''' <summary>The username that created the worksheet</summary>
        <UserNameAttribute>
        Public Property CreatedByUsername() As String

        ''' <summary>
        ''' SampleCounter, MinRows, MaxRows and FreeSlots are plain Decimal rather than nullable, so
        ''' they read 0 when never set and cannot express an unknown value.
        ''' </summary>
        Public Property SampleCounter() As Decimal

        Public Property MinRows() As Decimal
        Public Property MaxRows() As Decimal
        Public Property FreeSlots() As Decimal

        Public Property Complete() As NullableBool

        Public Property ValidationCF() As String

        <MaxLength(80)>
        Public Property DescriptionDocument() As String

        <MaxRangeDecimal(12, 4)>
        Public Property DescriptionDocumentVersion As Nullable(Of Decimal)

        ''' <summary>
        ''' LastComment has no length limit and plays no part in HasComments, which looks only at
        ''' ModifyReason.
        ''' </summary>
        Public Property LastComment() As String

        <MaxLength(2)>
        Public Property WorksheetClass() As String

        <PreventCustomExport>
        Public Property LogHistory() As NullableBool

        <MaxLength(255)>
        Public Property ModifyReason() As String

        Public Property HasAtLeastOneFixedPosElement() As Boolean

        ''' <summary>
        ''' True only when ModifyReason has at least one character. Nothing and an empty string give
        ''' False, while a single space gives True because IsNullOrEmpty does not trim whitespace.
        ''' Neither Comment nor LastComment is consulted.
        ''' </summary>
        Public ReadOnly Property HasComments() As Boolean
            Get
                Return Not String.IsNullOrEmpty(ModifyReason)
            End Get
        End Property

        <MaxLength(40)>
        Public Property LifeCycleDescription() As String

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion() As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion

        Public Property AllowAnyInfoProfile() As NullableBool
        Public Property RunMode() As NullableBool

        ''' <summary>
        ''' Always reads ObjectType.Worksheet; assignments are discarded.
        ''' </summary>
        Public Property ObjectType() As ObjectType
            Get
                Return ObjectType.Worksheet
            End Get
            Set(value As ObjectType)
            End Set
        End Property

        ''' <summary>
        ''' Returns CodeMask alone. When CodeMask is Nothing, String.Format renders the argument as
        ''' an empty string, so the result is empty rather than Nothing.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", CodeMask)
        End Function

        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle() As Nullable(Of Decimal)

        Public Property Active() As NullableBool

        <IgnoreCompare>
        <PreventCustomExport>
        Public Property Status() As Decimal? Implements IDTOWithLifecycle.Status

        <IgnoreCompare>
        <PreventCustomExport>
        Public Property StatusDescription As String

        ''' <summary>
        ''' Forwards to the base class's AllowModify, so this type and the base share one stored
        ''' value.
        ''' </summary>
        Public Property AllowModify() As AllowModify
            Get
                Return MyBase.AllowModify
            End Get
            Set(value As AllowModify)
                MyBase.AllowModify = value
            End Set
        End Property

        ''' <summary>
        ''' The Unique ID of this DTO to be able to execute sql query without distinct
        ''' </summary>
        <DataMember>
        <IgnoreCompare>
        <PreventCustomExport>
        Public Property UNIQUE_ID() As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

        ''' <summary>
        ''' True if the worksheet has documents connected to it in the infofield
        ''' </summary>
        <YAXLib.YAXDontSerialize>
        <PreventCustomExport>
        Public Property HasDocumentsInInfofield As Boolean = False

        ' For usage with specific modifyreason input box
        Public Property Comment As String
    End Class
End Namespace
