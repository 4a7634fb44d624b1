' Holds the header fields of a protocol: identity and version, lifecycle status, descriptions,
' validity window, scheduling frequency and study settings. Through its interfaces it exposes ID
' as both the versioning object id and the general id, and it reports a fixed object type. This
' lets code written against the lifecycle, versioning and id interfaces handle a protocol header
' without knowing this class.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
Public Class ProtocolHeaderDTO
    Inherits HasComputedAllowModify
    Implements IDTOWithLifecycle, ISupportsVersioning, IHasId

    Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
    Public Property StatusDescription As String
    ''' <summary>
    ''' One property backs two interface members, so a write through either interface changes the
    ''' same value.
    ''' </summary>
    Public Property ID As Decimal? Implements ISupportsVersioning.ObjectId, IHasId.ID
    Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion
    Public Property Active As NullableBool
    Public Property ShortDescription As String
    Public Property Description As String
    Public Property EffectiveFrom As Nullable(Of DateTimeOffset)
    Public Property EffectiveTill As Nullable(Of DateTimeOffset)
    Public Property DescriptionDocument As String
    Public Property DescriptionDocumentVersion As Decimal?
    Public Property ConfirmUserId As String
    Public Property NumberOfPlannedStudies As Decimal?
    Public Property FrequencyType As FrequencyType
    ''' <summary>
    ''' FrequencyValue and LastCount are non-nullable Decimals, so they read as zero when never set,
    ''' unlike most numeric fields here.
    ''' </summary>
    Public Property FrequencyValue As Decimal
    Public Property FrequencyUnit As String
    Public Property InvertFrequency As NullableBool
    Public Property LastScheduled As Nullable(Of DateTimeOffset)
    Public Property LastCount As Decimal
    Public Property LastValue As String
    Public Property LabelFormat As String
    Public Property PlannedResponsible As Decimal?
    Public Property StudyCodeMask As String
    Public Property StudyLifeCycle As Decimal?
    Public Property StudyLifeCycleVersion As Decimal?
    Public Property StatusStyle1 As String
    Public Property InheritAttribute As ThreeState
    Public Property LastComment As String
    Public Property LogHistory As Enums.NullableBool
    Public Property LifeCycle As Nullable(Of Decimal)
    Public Property LifecycleVersion As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion
    Public Property LifeCycleDescription As String

    ''' <summary>
    ''' Has no setter and reads no instance state, so every header reports Protocol.
    ''' </summary>
    Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
        Get
            Return Enums.ObjectType.Protocol
        End Get
    End Property

    Public Property AllowModify As AllowModify

End Class
End Namespace
