Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports YAXLib

Namespace Model
    ''' <summary>
    ''' Data record for one request header. Several interface members below are explicit aliases of
    ''' public properties, so writing through an interface changes the public property too.
    ''' </summary>
    Public Class RequestHeaderDTO
        Inherits HasComputedAllowModify
        Implements Interfaces.IDTOWithLifecycle, Interfaces.IHasRequest, IHasId, IHasContext, ISupportsCodeMask, Interfaces.IDTOWithExecDates, IAssignableToWorkspaceDTO, Interfaces.IHasParent

        ''' <summary>
        ''' Identifier: Primary key - Provided by database
        ''' </summary>
        Public Property ID As Decimal?
        ''' <summary>
        ''' IHasRequest.RequestId reads and writes ID, so assigning RequestId through the interface
        ''' also changes the primary key.
        ''' </summary>
        Private Property IHasRequest_RequestId As Decimal? Implements Interfaces.IHasRequest.RequestId
            Get
                Return ID
            End Get
            Set(ByVal value As Decimal?)
                ID = value
            End Set
        End Property
        ''' <summary>
        ''' IHasId.ID is also backed by ID. This request has one identity, whichever interface a
        ''' caller uses.
        ''' </summary>
        Private Property IHasId_ID As Decimal? Implements IHasId.ID
            Get
                Return Me.ID
            End Get
            Set(ByVal value As Decimal?)
                Me.ID = value
            End Set
        End Property
        ''' <summary>
        ''' Marked to be ignored in comparison. Identifier text and ToString are built from this
        ''' value.
        ''' </summary>
        <IgnoreCompareAttribute()>
        <MaxLength(20)>
        Public Property CodeMask As String Implements ISupportsCodeMask.CodeMask
        Public Property ShortDescription As String
        ''' <summary>
        ''' Request context
        ''' </summary>
        <MaxRangeDecimal(12)>
        Public Property CONTEXT As Decimal? Implements IHasContext.CONTEXT
        ''' <summary>
        ''' Request context
        ''' </summary>
        <MaxLength(40)>
        Public Property RequestContextDescription As String
        ''' <summary>
        ''' Request description
        ''' </summary>
        <MaxLength(80)>
        Public Property Description As String
        Public Property CreationDate As DateTimeOffset?
        ''' <summary>
        ''' Style Information
        ''' </summary>
        <MaxLength(255)>
        Public Property StatusStyle1 As String
        ''' <summary>
        ''' Request template
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Public Property TemplateId As Decimal? Implements ISupportsCodeMask.TemplateId
        ''' <summary>
        ''' Request template version
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Public Property TemplateVersion As Decimal? Implements ISupportsCodeMask.TemplateVersion
        ''' <summary>
        ''' Request template short description
        ''' </summary>
        <MaxLength(20)>
        Public Property TemplateShortDescription As String Implements ISupportsCodeMask.TemplateShortDescription
        ''' <summary>
        ''' Request template long description
        ''' </summary>
        <MaxLength(80)>
        Public Property DescriptionDocument As String
        ''' <summary>
        ''' Request template version long description
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Public Property DescriptionDocumentVersion As Decimal?
        ''' <summary>
        ''' Sampling date of initial sample
        ''' </summary>
        Public Property SamplingDate As DateTimeOffset?
        ''' <summary>
        ''' Request creator
        ''' </summary>
        <MaxRangeDecimal(12)>
        Public Property CreatedBy As Decimal?
        ''' <summary>
        ''' Request class A|D|F|G|S
        ''' </summary>
        <MaxLength(2)>
        Public Property RequestClass As String
        <UserNameAttribute()>
        Public Property CreatedByUsername As String
        ''' <summary>
        ''' Start date of the planned execution
        ''' </summary>
        Public Property ExecutionStartDate As DateTimeOffset? Implements Interfaces.IDTOWithExecDates.ExecutionStartDate
        ''' <summary>
        ''' Finish date of the planned execution
        ''' </summary>
        Public Property ExecutionEndDate As DateTimeOffset? Implements Interfaces.IDTOWithExecDates.ExecutionEndDate
        ''' <summary>
        ''' Due date
        ''' </summary>
        Public Property DueDate As DateTimeOffset?
        Public Property Date1 As DateTimeOffset?
        Public Property Date2 As DateTimeOffset?
        Public Property Date3 As DateTimeOffset?
        Public Property Date4 As DateTimeOffset?
        Public Property Date5 As DateTimeOffset?
        ''' <summary>
        ''' Can inhertit samples w/o restriction
        ''' </summary>
        <MaxLength(1)>
        Public Property AllowAnySampleType As String
        ''' <summary>
        ''' Enable functions like add plate/sample in front end: "X"|""
        ''' </summary>
        <MaxLength(1)>
        Public Property AllowNewSample As String
        ''' <summary>
        ''' Can inherit samples w/o restriction
        ''' </summary>
        Public Property AllowAnyInfoProfile As Global.RnD.Common.Enums.NullableBool
        Public Property HasFormulaWorkbench As Global.RnD.Common.Enums.NullableBool
        ''' <summary>
        ''' Lifecycle node
        ''' </summary>
        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements Interfaces.IDTOWithLifecycle.LifecycleVersion
        ''' <summary>
        ''' Lifecycle long description
        ''' </summary>
        <MaxLength(40)>
        Public Property LifeCycleDescription As String
        ''' <summary>
        ''' Responsible
        ''' </summary>
        <MaxRangeDecimal(12)>
        Public Property ResponsibleForHandlingOfRequest As Decimal?
        ''' <summary>
        ''' Responsible username 
        ''' </summary>
        <UserNameAttribute()>
        Public Property ResponsibleForHandlingOfRequestUsername As String
        ''' <summary>
        ''' Samples count
        ''' </summary>
        <MaxRangeDecimal(38)>
        Public Property NumberOfSamplesAssigned As Decimal?
        ''' <summary>
        ''' Child request count
        ''' </summary>
        <MaxRangeDecimal(38)>
        Public Property NumberOfChildRequests As Decimal?
        ''' <summary>
        ''' LogHistory
        ''' </summary>
        <PreventCustomExportAttribute()>
        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool
        <MaxRangeDecimal(3)>
        Public Property Priority As Decimal?
        <MaxLength(20)>
        Public Property LabelFormat As String
        <MaxLength(255)>
        Public Property ModifyReason As String
        Public Property Comment As String
        Public Property LastComment As String
        ''' <summary>
        ''' Only ModifyReason counts here. Comment and LastComment do not affect it. A null or empty
        ''' ModifyReason gives False.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(ModifyReason)
            End Get
        End Property

        ''' <summary>
        ''' This flag and the others marked YAXDontSerialize are skipped by YAXLib. After a
        ''' serialize and deserialize round trip they fall back to their defaults, False or Nothing.
        ''' </summary>
        <YAXDontSerialize()>
        Public Property HasSample As Boolean
        <YAXDontSerialize()>
        Public Property HasChildRequests As Boolean
        <YAXDontSerialize()>
        Public Property HasPlates As Boolean
        <YAXDontSerialize()>
        Public Property HasSpecifications As Boolean
        <YAXDontSerialize()>
        Public Property ChildRqClass As String
        <YAXDontSerialize()>
        Public Property HasDistinctChildRqClasses As Boolean
        <MaxLength(20)>
        Public Property RequestTemplateType As String
        <MaxLength(40)>
        Public Property RequestTemplateTypeDescription As String
        <MaxLength(20)>
        Public Property RequestTemplateTypeShortDescription As String

        ''' <summary>
        ''' Determine if the sample is assignable to stock; it derives for the main request type 
        ''' </summary>
        ''' <remarks>This is not passed from database, but extracted only after the main request type functionality is implemented on the app side</remarks>
        <YAXDontSerialize()>
        Public Property HasAssignableSample As Boolean

        ''' <summary>
        ''' The child request types that can be assigned to the request
        ''' </summary>
        ''' <remarks>This is not passed from database, but extracted only after the main request type functionality is implemented on the app side</remarks>
        <YAXDeserializeInto(GetType(System.Collections.Generic.List(Of String)))>
        Public Property AssignableRequestTypes As IEnumerable(Of String)
        ''' <summary>
        ''' Always returns ObjectType.Request. The setter discards its value, so assignment or
        ''' deserialization cannot change the type.
        ''' </summary>
        Public Property ObjectType As RnD.Common.Enums.ObjectType
            Get
                Return Global.RnD.Common.Enums.ObjectType.Request
            End Get
            Set(value As Global.RnD.Common.Enums.ObjectType)
            End Set
        End Property

        ''' <summary>
        ''' For example, CodeMask "R-100" gives "RQ: R-100.". A Nothing CodeMask gives "RQ: .",
        ''' because String.Format writes a null argument as empty text.
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return String.Format("RQ: {0}.", CodeMask)
        End Function

        ''' <summary>
        ''' Returns Nothing when CodeMask is unset, so callers that need display text should handle
        ''' null.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return CodeMask
        End Function

        ''' <summary>
        ''' Request lifecycle
        ''' </summary>
        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As Decimal?
        ''' <summary>
        ''' Active flag: X=active, false = inactive
        ''' </summary>
        Public Property Active As Global.RnD.Common.Enums.NullableBool
        ''' <summary>
        ''' One value serves both IDTOWithStatus.Status and IDTOWithLifecycle.Status. Status updates
        ''' made through either interface are seen by both.
        ''' </summary>
        Public Property Status As Decimal? Implements Interfaces.IDTOWithLifecycle.Status
        Public Property StatusDescription As String

        ''' <summary>
        ''' Overloads exposes the base AllowModify as IDTO.AllowModify. Reads and writes go straight
        ''' to the base property, so the value is kept there.
        ''' </summary>
        Public Overloads Property AllowModify As Enums.AllowModify
            Get
                Return MyBase.AllowModify
            End Get
            Set(value As Enums.AllowModify)
                MyBase.AllowModify = value
            End Set
        End Property

        ''' <summary>
        ''' Returns 0 when ID is Nothing. Assignments are ignored, so setting this never changes ID.
        ''' </summary>
        <Obsolete("This is VB6 legacy. Use ID instead.")>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
            Get
                Return If(ID, 0)
            End Get
            Set(value As Decimal)
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False, is not serialized, and is excluded from custom export.
        ''' </summary>
        <YAXDontSerialize()>
        <PreventCustomExportAttribute()>
        Public Property HasDocumentsInInfofield As Boolean = False

    End Class
End Namespace
