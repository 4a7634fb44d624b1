' Defines four stub classes (workspace, sample type, study and worksheet) that carry values and
' contain no logic beyond auto-implemented properties. Each is marked with IBaseStub without any
' Implements clauses on its members. Because every constructor is Friend, code outside this
' assembly can read and set the properties of a stub it is handed but cannot create one.
' Unassigned Decimal properties read 0, while Decimal? and DateTimeOffset? properties read
' Nothing, so an optional value that was never set can be told apart from a zero. Enum-typed
' properties start at the underlying value 0.
Imports RnD.Common
Imports RnD.Common.Interfaces

Namespace Stubs

    Public Class WorkspaceStub
        Implements IBaseStub

#Region "Constructor"

        'Added the "Friend" Sub New (instead of public) so this object cannot be created outside of the assembly
        Friend Sub New()

        End Sub

#End Region

#Region "Properties"
        Public Property ID As Decimal
        Public Property Version As Decimal
        Public Property Description As String
        Public Property ShortDescription As String
        Public Property AllowModify As Enums.AllowModify
        Public Property IsActive As Enums.NullableBool
        ''' <summary>
        ''' Nothing here means no life cycle was assigned, whereas ID and Version fall back to 0
        ''' when unset.
        ''' </summary>
        Public Property LifeCycleID As Decimal?

        Public Property Status As Decimal?
        Public Property CreatedBy As Decimal?
        Public Property CreatedByUsername As String

        Public Property AccessRight As Enums.AccessRight
        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool
#End Region

    End Class

    ''' <summary>
    ''' Holds the most fields of the four stubs: a validity window, shelf life, scheduling
    ''' frequency, the last scheduling state, and separate life-cycle fields for the sample type
    ''' itself and for its samples.
    ''' </summary>
    Public Class SampleTypeStub
        Implements IBaseStub

#Region "Constructor"

        Friend Sub New()

        End Sub

#End Region

#Region "Properties"
        Public Property ID As Decimal
        Public Property Version As Decimal
        Public Property IsCurrent As Enums.NullableBool
        ''' <summary>
        ''' The two bounds are independent nullable values that the stub does not relate to each
        ''' other, so either one can be Nothing on its own.
        ''' </summary>
        Public Property EffectiveFrom As DateTimeOffset?
        Public Property EffectiveTill As DateTimeOffset?

        Public Property Description As String
        Public Property IsTemplate As Enums.NullableBool
        Public Property ConfirmUserId As String

        ''' <summary>
        ''' The value and its free-text unit are set separately, so a new stub reads 0 with a unit
        ''' of Nothing.
        ''' </summary>
        Public Property ShelfLifeValue As Decimal
        Public Property ShelfLifeUnit As String
        Public Property PlannedSamples As Decimal?

        Public Property FrequencyType As Enums.FrequencyType
        Public Property FrequencyValue As Decimal
        Public Property FrequencyUnit As String

        Public Property InvertFrequency As Enums.NullableBool

        ''' <summary>
        ''' LastScheduled can be Nothing, but LastCount reads 0 until assigned, so a zero count
        ''' alone does not show that scheduling has never run.
        ''' </summary>
        Public Property LastScheduled As DateTimeOffset?
        Public Property LastCount As Decimal
        Public Property LastValue As String

        Public Property Priority As Decimal?

        Public Property LabelFormat As String

        Public Property DescriptionDocument As String
        Public Property DescriptionDocumentVersion As Decimal

        Public Property AllowAnyParameterProfile As Enums.NullableBool

        Public Property SampleLifeCycleID As Decimal?
        Public Property SampleLifeCycleVersion As Decimal?
        Public Property SampleLifeCycleDescription As String

        Public Property InheritAttribute As Enums.ThreeState
        Public Property InheritGroupKey As String
        Public Property SampleTypeClass As String
        Public Property ShortDescription As String
        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool
        Public Property AllowModify As Enums.AllowModify

        Public Property IsActive As Enums.NullableBool

        Public Property LifeCycleID As Decimal?
        Public Property LifeCycleVersion As Decimal?
        Public Property Status As Decimal?
        Public Property ModifyReason As String
        Public Property AccessRight As Enums.AccessRight


#End Region

    End Class

    ''' <summary>
    ''' The study and its protocol are both non-nullable, so an unassigned stub reports 0 for Study,
    ''' Protocol and ProtocolVersion.
    ''' </summary>
    Public Class StudyStub
        Implements IBaseStub

#Region "Constructor"

        Friend Sub New()

        End Sub

#End Region

#Region "Properties"
        Public Property AllowModify As Enums.AllowModify

        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool
        Public Property LifeCycle As Decimal?
        Public Property LifeCycleVersion As Decimal?
        Public Property Status As Decimal?
        Public Property Active As Enums.NullableBool
        Public Property Study As Decimal
        Public Property Protocol As Decimal
        Public Property ProtocolVersion As Decimal

#End Region

    End Class

    Public Class WorksheetStub
        Implements IBaseStub

#Region "Constructor"
        Friend Sub New()

        End Sub
#End Region

#Region "Properties"
        Public Property WorksheetType As Decimal?
        Public Property WorksheetTypeVersion As Decimal?
        Public Property WorksheetId As Decimal
        Public Property Delay As Decimal
        Public Property DelayUnit As Enums.DelayUnit
        ''' <summary>
        ''' MaxRows and MinRows are plain decimals, and nothing here keeps MinRows at or below
        ''' MaxRows.
        ''' </summary>
        Public Property MaxRows As Decimal
        Public Property MinRows As Decimal
        Public Property Complete As Enums.NullableBool
        Public Property InheritAttributes As Enums.ThreeState
        Public Property AllowModify As Enums.AllowModify

        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool

        Public Property LifeCycle As Decimal?

        Public Property LifeCycleVersion As Decimal?

        Public Property Status As Decimal?

        Public Property Active As Enums.NullableBool

        Public Property Sequence As Decimal
        ''' <summary>
        ''' DueDate is Nothing when no due date was set, unlike Sequence and Delay, which read 0.
        ''' </summary>
        Public Property DueDate As DateTimeOffset?
#End Region

    End Class

End Namespace
