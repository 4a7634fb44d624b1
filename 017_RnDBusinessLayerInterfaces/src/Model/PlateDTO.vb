' Defines the data transfer objects for a plate. PlateHeaderDTO holds identity, description,
' scheduling, layout, lifecycle and workspace fields. PlateFullDTO adds nested attributes, info
' fields, access rights, samples, info cards and wells. PlateGridRowDTO adds a save flag for grid
' rows. Property attributes carry length and decimal-range limits, plus serialization and export
' hints for YAXLib and the application's own tooling. PlateFullDTO.EvaluateNestedTypes turns
' deferred sequences into lists and recurses into samples and info cards, so later enumeration
' works on fixed collections.
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports YAXLib
Imports RnD.Common.Attributes
Imports RnD.Common.Enums

Namespace Model


    ''' <summary>
    ''' Implements several interfaces so that shared code can read the ID, code mask, template,
    ''' lifecycle status, execution dates and workspace UNIQUE_ID without knowing the concrete plate
    ''' type.
    ''' </summary>
    Public Class PlateHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle
        Implements IHasId, ISupportsCodeMask, IDTOWithExecDates
        Implements IAssignableToWorkspaceDTO

        Public Property ID As Nullable(Of Decimal) Implements IHasId.ID
        <IgnoreCompare> <MaxLength(20)> Public Property CodeMask As String Implements ISupportsCodeMask.CodeMask
        Public Property ShortDescription As String
        <MaxLength(80)> Public Property Description As String
        Public Property CreationDate As Nullable(Of DateTimeOffset)
        <MaxRangeDecimal(12, 4)> Public Property TemplateId As Nullable(Of Decimal) Implements ISupportsCodeMask.TemplateId
        <MaxLength(20)> Public Property TemplateShortDescription As String Implements ISupportsCodeMask.TemplateShortDescription
        <MaxRangeDecimal(12, 4)> Public Property TemplateVersion As Nullable(Of Decimal) Implements ISupportsCodeMask.TemplateVersion
        <MaxLength(255)> Public Property StatusStyle1 As String
        Public Property PlateHeaderCF As String
        <MaxRangeDecimal(12)> Public Property CreatedBy As Nullable(Of Decimal)
        Public Property ExecutionStartDate As Nullable(Of DateTimeOffset) Implements IDTOWithExecDates.ExecutionStartDate
        Public Property ExecutionEndDate As Nullable(Of DateTimeOffset) Implements IDTOWithExecDates.ExecutionEndDate
        Public Property DueDate As Nullable(Of DateTimeOffset)
        <MaxRangeDecimal(3)> Public Property Priority As Nullable(Of Decimal)
        Public Property Date1 As Nullable(Of DateTimeOffset)
        Public Property Date2 As Nullable(Of DateTimeOffset)
        Public Property Date3 As Nullable(Of DateTimeOffset)
        Public Property Date4 As Nullable(Of DateTimeOffset)
        Public Property Date5 As Nullable(Of DateTimeOffset)
        <MaxRangeDecimal(12)> Public Property Responsible As Nullable(Of Decimal)
        <UserNameAttribute> Public Property CreatedByUsername As String
        ''' <summary>
        ''' These counters and dimensions are plain Decimal, not Nullable, so an instance that was
        ''' never filled in reads 0 here, whereas the Nullable fields above read Nothing.
        ''' </summary>
        Public Property SampleCounter As Decimal
        Public Property MinRows As Decimal
        Public Property MaxRows As Decimal
        Public Property MaxColumns As Decimal
        Public Property FreeSlots As Decimal
        Public Property Complete As NullableBool
        Public Property ValidationCF As String
        Public Property LastComment As String
        Public Property Comment As String

        ''' <summary>
        ''' The layout id and version pairs are non-nullable as well, so an unassigned layout shows
        ''' up as id 0 and version 0 rather than Nothing.
        ''' </summary>
        Public Property WellAssignmentLayoutId As Decimal
        Public Property WellAssignmentLayoutVersion As Decimal
        Public Property WellDataEntryLayoutId As Decimal
        Public Property WellDataEntryLayoutVersion As Decimal
        Public Property WellValidationLayoutId As Decimal
        Public Property WellValidationLayoutVersion As Decimal

        Public Property WellAssignmentLayoutShortDesc As String
        Public Property WellDataEntryLayoutShortDesc As String
        Public Property WellValidationLayoutShortDesc As String

        <PreventCustomExport>
        Public Property LogHistory As NullableBool
        <MaxLength(255)> Public Property ModifyReason As String
        Public Property HasAtLeastOneFixedPosElement As Boolean
        ''' <summary>
        ''' Derived only from ModifyReason, not from Comment or LastComment; a ModifyReason of
        ''' Nothing or an empty string gives False.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.ModifyReason)
            End Get
        End Property
        <MaxLength(40)> Public Property LifeCycleDescription As String
        <MaxRangeDecimal(12, 4)> Public Property LifecycleVersion As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion
        Public Property AllowAnyInfoProfile As NullableBool
        Public Property RunMode As NullableBool
        Public Property PlateHeadersCustomFunction As String

        ''' <summary>
        ''' The getter always returns Plate and the setter discards whatever is assigned, so the
        ''' value stays fixed even after deserialization or property copying writes to it.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                Return Enums.ObjectType.Plate
            End Get
            Set(value As ObjectType)
            End Set
        End Property

        ''' <summary>
        ''' When CodeMask is Nothing, String.Format renders the argument as an empty string, so
        ''' ToString returns an empty string rather than Nothing.
        ''' </summary>
        Public Overrides Function ToString() As String
            ' CodeMask is passed as an argument, so any braces in it are kept as text.
            Return String.Format("{0}", CodeMask)
        End Function

        <MaxRangeDecimal(12, 0)> Public Property LifeCycle As Nullable(Of Decimal)
        Public Property Active As NullableBool
        Public Property Status As Nullable(Of Decimal) Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String

        Public Property AllowModify As AllowModify

        ''' <summary>
        ''' Non-nullable, so a plate not yet assigned to a workspace reads 0 through
        ''' IAssignableToWorkspaceDTO.
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID


        ''' <summary>
        ''' This property is used to check if there are any links or file attachments stored in Infofields
        ''' </summary>
        ''' <remarks>This is different than HasComments since this means that there are 1 or more attachments uploaded to the DMS or if there is a link added to one of the infofields</remarks>
        <YAXDontSerialize>
        <PreventCustomExport>
        Public Property HasDocumentsInInfofield As Boolean = False


    End Class

    ''' <summary>
    ''' Extends the header with its child collections. The interface-typed properties are given
    ''' concrete List types for YAXLib deserialization.
    ''' </summary>
    Public Class PlateFullDTO
        Inherits PlateHeaderDTO
        Implements IHasInfocardsAndAttributes
        Implements IEnumeratorEvaluator


        ''' <summary>
        ''' Kept out of both YAXLib serialization and custom export, so the value lives only on the
        ''' in-memory object.
        ''' </summary>
        <YAXDontSerialize> <PreventCustomExport> Public Property TransactionId As Long

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasInfocardsAndAttributes.Attributes
        ''' <summary>
        ''' The property is declared as IEnumerable, so YAXDeserializeInto tells YAXLib to build a
        ''' concrete List(Of InfoFieldDTO) when reading.
        ''' </summary>
        <YAXDeserializeInto(GetType(List(Of InfoFieldDTO)))> Public Property InfoFields As IEnumerable(Of InfoFieldDTO)

        ''' <summary>
        ''' Each entry is serialized recursively as an AccessRight element, and the collection is
        ''' excluded from custom export.
        ''' </summary>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
        <YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
        <PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)

        <YAXDeserializeInto(GetType(List(Of SampleFullDTO)))>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="Sample")>
        Public Property Samples As IEnumerable(Of SampleFullDTO)

        Public Property InfoCards As IEnumerable(Of InfoCardFullDTO) Implements IHasInfocardsAndAttributes.InfoCards

        <YAXDeserializeInto(GetType(List(Of WellDTO)))>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="Well")>
        Public Property Wells As IEnumerable(Of WellDTO)


        Public Property PlateIdAttribute As String
        Public Property PlateWorklistTaskId As String


        ''' <summary>
        ''' Only Attributes, InfoFields, Samples and InfoCards are converted here. Each one is
        ''' skipped when it is Nothing, so calling this on a partly filled DTO is fine.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements RnD.Common.Interfaces.IEnumeratorEvaluator.EvaluateNestedTypes
            If Attributes IsNot Nothing Then
                ' ToList replaces a possibly deferred query with a materialized list, so later
                ' enumerations do not run the query again.
                Me.Attributes = Me.Attributes.ToList()
            End If
            If Me.InfoFields IsNot Nothing Then Me.InfoFields = Me.InfoFields.ToList()
            If Me.Samples IsNot Nothing Then
                Me.Samples = Me.Samples.ToList()
                ' The loop runs over the list just stored, so the samples evaluated here are the
                ' same instances later readers see. Iterating a deferred projection could yield
                ' fresh objects on each pass.
                For Each lSample In Me.Samples
                    lSample.EvaluateNestedTypes()
                Next
            End If

            ' Handled the same way as Samples: materialize first, then let each info card evaluate
            ' its own nested collections.
            If Me.InfoCards IsNot Nothing Then
                Me.InfoCards = Me.InfoCards.ToList()
                For Each lInfoCard In Me.InfoCards
                    lInfoCard.EvaluateNestedTypes()
                Next
            End If
        End Sub

    End Class

    Public Class PlateGridRowDTO
        Inherits PlateFullDTO

        ''' <summary>
        ''' Initialized to True on every new instance, so a row counts as needing a save until a
        ''' caller sets this to False.
        ''' </summary>
        Public Property ShouldSaveChanges As Boolean = True

    End Class
End Namespace
