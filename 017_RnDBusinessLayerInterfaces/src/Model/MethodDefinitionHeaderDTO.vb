' Holds the header fields of a test method definition: identity and version, lifecycle and status,
' validity period, display texts and behaviour flags. MaxLength limits string lengths, Required
' marks the identity fields, and the custom MaxRangeDecimal attributes constrain the decimal
' values. The class-level attribute links the type to a named validation model. Through its
' interfaces the object exposes a versioned identity, lifecycle state and a workspace unique id.
' ObjectType always reports TestMethod.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model

<HasUpshotModel("Validation.MethodDefinition")>
Public Class MethodDefinitionHeaderDTO
    Inherits HasComputedAllowModify
    Implements IDTOWithLifecycle, ISupportsVersioning, IAssignableToWorkspaceDTO

    Private _ID As Decimal?
    Private _Version As Decimal?
    Private _LifeCycleVersion As Decimal?
    Private _IsActive As NullableBool

    ''' <summary>
    ''' Required for validation and marked to be skipped in comparisons. The accessor passes
    ''' straight through _ID, so ObjectId and the ISupportsVersioning member are one value.
    ''' </summary>
    <IgnoreCompareAttribute>
    <Required>
    <MaxRangeDecimal(12)>
    Public Property ObjectId As Decimal? Implements ISupportsVersioning.ObjectId
        Get
            Return _ID
        End Get
        Set(ByVal value As Decimal?)
            _ID = value
        End Set
    End Property

    ''' <summary>
    ''' Same pass-through pattern as ObjectId, backed by _Version.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion
        Get
            Return _Version
        End Get
        Set(ByVal value As Decimal?)
            _Version = value
        End Set
    End Property


    <MaxLength(80)>
    Public Property Description As String

    <MaxRangeDecimal(5)>
    Public Property Sequence As Decimal?

    Public Property LogHistory As NullableBool

    <MaxRangeDecimal(12, 0)>
    Public Property LifeCycle As Decimal?

    ''' <summary>
    ''' The IDTOWithLifecycle member reads and writes _LifeCycleVersion directly.
    ''' </summary>
    <MaxRangeDecimal(12, 4)>
    Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        Get
            Return _LifeCycleVersion
        End Get
        Set(ByVal value As Decimal?)
            _LifeCycleVersion = value
        End Set
    End Property

    <MaxLength(40)>
    Public Property LifeCycleDescription As String

    <MaxLength(255)>
    Public Property StatusStyle1 As String

    Public Property AutoCreateCells As NullableBool

    Public Property ResultEditable As NullableBool

    <MaxRangeDecimal(12)>
    Public Property Executor As Decimal?

    <MaxLength(40)>
    Public Property Format As String

    Public Property IsCurrent As NullableBool

    ''' <summary>
    ''' Has no setter and returns a constant, so versioning code always sees TestMethod for this
    ''' type.
    ''' </summary>
    Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
        Get
            Return RnD.Common.Enums.ObjectType.TestMethod
        End Get
    End Property

    Public Property EffectiveFrom As DateTimeOffset?

    Public Property EffectiveTill As DateTimeOffset?

    <MaxLength(80)>
    Public Property Unit As String

    Public Property IsTemplate As NullableBool

    <MaxRangeDecimal(12, 0)>
    Public Property SampleLifyCycleId As Decimal?

    Public Property ConfirmComplete As NullableBool

    Public Property AutoRecalculate As NullableBool

    <MaxLength(20)>
    Public Property ShortDescription As String

    Public Property InheritAttribute As ThreeState

    Public Property LastComment As String

    ''' <summary>
    ''' True when LastComment has at least one character. Null or empty gives False, while
    ''' whitespace-only text still counts as a comment.
    ''' </summary>
    Public ReadOnly Property HasComments As Boolean
        Get
            Return String.IsNullOrEmpty(Me.LastComment) = False
        End Get
    End Property

    Public Property IsCreatedAfterFixRendering As Boolean?

    ''' <summary>
    ''' Example: ShortDescription "PH" with Sequence 3 gives "MT: PH Seq: 3.". A null Sequence
    ''' formats as blank, giving "MT: PH Seq: .".
    ''' </summary>
    Public Overrides Function GetIdentifier() As String
        Return String.Format("MT: {0} Seq: {1}.", Me.ShortDescription, Me.Sequence)
    End Function

    ''' <summary>
    ''' Returns only ShortDescription, or an empty string when it is null, because String.Format
    ''' renders a null argument as empty.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}", Me.ShortDescription)
    End Function

    Public Property StatusDescription As String

    Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

    Public Property Active As NullableBool
        Get
            Return _IsActive
        End Get
        Set(ByVal value As NullableBool)
            _IsActive = value
        End Set
    End Property

    Public Property AllowModify As AllowModify

    ''' <summary>
    ''' Not nullable, so an unset id reads as 0 through IAssignableToWorkspaceDTO.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
End Class
End Namespace 'RnD.BusinessLayer.Interfaces.Model
