' Carries the header fields of a worksheet type definition, exposing one id under both IHasId and
' ISupportsVersioning. Lifecycle, code mask and description document are held as
' number-plus-version pairs. ObjectType is fixed, HasComments is derived from ModifyReason, and
' ToString shows ShortDescription.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
''' <summary>
''' DTO used for serialization/deserialization over OData/REST regarding WorkSheet Type definition.
''' </summary>
Public Class WorksheetTypeHeaderDTO
    Inherits HasComputedAllowModify
    Implements IDTOWithLifecycle, IHasId, ISupportsVersioning, IAssignableToWorkspaceDTO
#Region "IHasId Members"

    ''' <summary>
    ''' This one property implements both IHasId.ID and ISupportsVersioning.ObjectId, so a value set
    ''' through either interface is read back through the other.
    ''' </summary>
    Public Property ID As Nullable(Of Decimal) Implements IHasId.ID, ISupportsVersioning.ObjectId

#End Region

#Region "ISupportsVersioning"

    Public Property ObjectVersion As Nullable(Of Decimal) Implements ISupportsVersioning.ObjectVersion

    ''' <summary>
    ''' Has no setter and no backing field, so every instance reports WorksheetType whatever its
    ''' contents.
    ''' </summary>
    Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
        Get
            Return RnD.Common.Enums.ObjectType.WorksheetType
        End Get
    End Property

#End Region

    Public Property ShortDescription As String

    Public Property EffectiveFrom As Nullable(Of DateTimeOffset)

    Public Property EffectiveTill As Nullable(Of DateTimeOffset)

    Public Property Description As String

    Public Property DescriptionDocument As String

    Public Property DescriptionDocumentVersion As Nullable(Of Decimal)

    ''' <summary>
    ''' Both row limits are plain Decimal, so an unset value reads as 0 rather than null.
    ''' </summary>
    Public Property MinRows As Decimal

    Public Property MaxRows As Decimal

    Public Property WorksheetCodeMask As String

    Public Property WorksheetCodeMaskVersion As Nullable(Of Decimal)

    Public Property WorksheetLifeCycle As Nullable(Of Decimal)

    Public Property WorksheetLifeCycleVersion As Nullable(Of Decimal)

    Public Property InheritAttribute As ThreeState

    Public Property ModifyReason As String

    ''' <summary>
    ''' True for any ModifyReason that is not Nothing or empty; a single space, for example, gives
    ''' True.
    ''' </summary>
    Public ReadOnly Property HasComments As Boolean
        Get
            Return Not String.IsNullOrEmpty(ModifyReason)
        End Get
    End Property

    Public Property WorksheetTypeClass As String

    Public Property LogHistory As NullableBool

    Public Property LifeCycleDescription As String

    Public Property LifecycleVersion As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion

    Public Property StatusStyle1 As String

    Public Property RunMode As NullableBool

    Public Property AllowAnyInfoProfile As NullableBool

    Public Property WorksheetLayout As Nullable(Of Decimal)

    ''' <summary>
    ''' String.Format turns a Nothing ShortDescription into an empty string, so ToString never
    ''' returns Nothing.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}", ShortDescription)
    End Function

#Region "IDTOWithLifecycle Members"

    Public Property LifeCycle As Nullable(Of Decimal)

    Public Property Active As NullableBool

    Public Property AllowModify As AllowModify

#End Region

#Region "IAssignableToWorkspaceDTO Members"

    Public Property Status As Nullable(Of Decimal) Implements IDTOWithLifecycle.Status

    Public Property StatusDescription As String

    ''' <summary>
    ''' Unlike ID, this is not nullable and reads 0 until assigned.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

#End Region

End Class
End Namespace
