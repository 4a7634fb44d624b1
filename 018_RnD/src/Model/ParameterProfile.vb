' Wraps a ParameterProfileFullDTO and exposes it through IParameterProfile, keeping every value in
' the DTO and none in fields of its own. Read-only properties return DTO fields as they are
' stored. Settable properties write to the DTO only when the new value differs from the stored
' one, and only then call NotifyPropertyChanged, so assigning an unchanged value raises no event.
' The Attributes and AccessRights getters build their collections through WrapperConverter from
' the DTO's lists, the API and this object. CommitChanges passes the whole object to the API's
' SaveParameterProfile, which needs API to be the concrete RnD.API.API class.
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.Utilities

Namespace Model
    ''' <summary>
    ''' The base class carries the DTO and the RndvPp type argument; the code here uses its
    ''' InternalDTO, API and NotifyPropertyChanged members and overrides its CommitChanges.
    ''' </summary>
    Public Class ParameterProfile
        Inherits CustomizationObject(Of ParameterProfileFullDTO, RndvPp)
        Implements IParameterProfile

#Region "DTO"
        ''' <summary>
        ''' Both arguments go straight to the base constructor. Nothing is copied out of the DTO
        ''' here, so every later read and write goes through InternalDTO.
        ''' </summary>
        Public Sub New(aParameterProfileDTO As ParameterProfileFullDTO, aApi As RnD.API.IAPI)
            MyBase.New(aParameterProfileDTO, aApi)
        End Sub
#End Region

#Region "I_ParameterProfileDtoExtensions"
        ''' <summary>
        ''' ID and Version are nullable, and a Nothing in the DTO is passed through as Nothing
        ''' without a default.
        ''' </summary>
        Public ReadOnly Property ID As Decimal? Implements IParameterProfile.ID
            Get
                Return InternalDTO.ObjectId
            End Get
        End Property

        Public ReadOnly Property Version As Decimal? Implements IParameterProfile.Version
            Get
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        ''' <summary>
        ''' Context is a plain Decimal, unlike the nullable ID and Version, so it always has a
        ''' value.
        ''' </summary>
        Public ReadOnly Property Context As Decimal Implements IParameterProfile.Context
            Get
                Return InternalDTO.Context
            End Get
        End Property

        Public ReadOnly Property ContextDescription As String Implements IParameterProfile.ContextDescription
            Get
                Return InternalDTO.ContextDescription
            End Get
        End Property

        ''' <summary>
        ''' The five context keys map one to one onto the DTO's upper-case CONTEXT_KEY1 to
        ''' CONTEXT_KEY5 fields and have no setters, so this class cannot change them.
        ''' </summary>
        Public ReadOnly Property ContextKey1 As String Implements IParameterProfile.ContextKey1
            Get
                Return InternalDTO.CONTEXT_KEY1
            End Get
        End Property

        Public ReadOnly Property ContextKey2 As String Implements IParameterProfile.ContextKey2
            Get
                Return InternalDTO.CONTEXT_KEY2
            End Get
        End Property

        Public ReadOnly Property ContextKey3 As String Implements IParameterProfile.ContextKey3
            Get
                Return InternalDTO.CONTEXT_KEY3
            End Get
        End Property

        Public ReadOnly Property ContextKey4 As String Implements IParameterProfile.ContextKey4
            Get
                Return InternalDTO.CONTEXT_KEY4
            End Get
        End Property

        Public ReadOnly Property ContextKey5 As String Implements IParameterProfile.ContextKey5
            Get
                Return InternalDTO.CONTEXT_KEY5
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements IParameterProfile.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        Public ReadOnly Property LifeCycle As Decimal? Implements IParameterProfile.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IParameterProfile.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property

        Public ReadOnly Property LifeCycleDescription As String Implements IParameterProfile.LifeCycleDescription
            Get
                Return InternalDTO.LifeCycleDescription
            End Get
        End Property

        Public ReadOnly Property Status As Decimal? Implements IParameterProfile.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        ''' <summary>
        ''' AllowModify, IsActive and AccessRight are read-only here, so the class never raises a
        ''' change notification for them.
        ''' </summary>
        Public ReadOnly Property AllowModify As Enums.AllowModify Implements IParameterProfile.AllowModify
            Get
                Return InternalDTO.AllowModify
            End Get
        End Property

        ''' <summary>
        ''' The interface name IsActive maps onto the DTO field Active.
        ''' </summary>
        Public ReadOnly Property IsActive As Enums.NullableBool Implements IParameterProfile.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property

        Public ReadOnly Property AccessRight As Enums.AccessRight Implements IParameterProfile.AccessRight
            Get
                Return InternalDTO.AccessRight
            End Get
        End Property

        ''' <summary>
        ''' Each setter below follows the same order: compare with the stored value, assign, then
        ''' notify. Notifying only after the assignment means a listener that reads the property
        ''' back sees the new value.
        ''' </summary>
        Public Property AllowAnyParameter As Enums.NullableBool Implements IParameterProfile.AllowAnyParameter
            Get
                Return InternalDTO.AllowAnyParameter
            End Get
            Set
                ' IsEqualTo is an extension method brought in by the ExtensionMethods import, and
                ' that method alone decides whether two values count as equal.
                If Not value.IsEqualTo(InternalDTO.AllowAnyParameter) Then
                    InternalDTO.AllowAnyParameter = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ConfirmAssignment As Enums.NullableBool Implements IParameterProfile.ConfirmAssignment
            Get
                Return InternalDTO.ConfirmAssignment
            End Get
            Set
                If Not value.IsEqualTo(InternalDTO.ConfirmAssignment) Then
                    InternalDTO.ConfirmAssignment = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Delay As Decimal? Implements IParameterProfile.Delay
            Get
                Return InternalDTO.Delay
            End Get
            Set
                If Not value.IsEqualTo(InternalDTO.Delay) Then
                    InternalDTO.Delay = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property DelayUnit As Enums.DelayUnit Implements IParameterProfile.DelayUnit
            Get
                Return InternalDTO.DelayUnit
            End Get
            Set
                If Not value.IsEqualTo(InternalDTO.DelayUnit) Then
                    InternalDTO.DelayUnit = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Description As String Implements IParameterProfile.Description
            Get
                Return InternalDTO.Description
            End Get
            Set
                ' String.Compare(String, String) is culture-sensitive and case-sensitive. Two
                ' Nothing values compare as 0, so no event is raised. Nothing against an empty
                ' string compares as -1, so replacing Nothing with an empty string is stored and
                ' notified.
                If [String].Compare(value, InternalDTO.Description) <> 0 Then
                    InternalDTO.Description = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property EffectiveFrom As System.DateTimeOffset? Implements IParameterProfile.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
            Set
                ' The shared Equals boxes both values. Two Nothing values are equal, and two
                ' DateTimeOffset values are equal when they mark the same instant. Setting 12:00
                ' +02:00 over a stored 10:00 +00:00 is therefore skipped, and the old offset stays
                ' in the DTO.
                If Not Equals(value, InternalDTO.EffectiveFrom) Then
                    InternalDTO.EffectiveFrom = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property EffectiveTill As System.DateTimeOffset? Implements IParameterProfile.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
            Set
                If Not Equals(value, InternalDTO.EffectiveTill) Then
                    InternalDTO.EffectiveTill = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Format As String Implements IParameterProfile.Format
            Get
                Return InternalDTO.Format
            End Get
            Set
                If [String].Compare(value, InternalDTO.Format) <> 0 Then
                    InternalDTO.Format = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property FrequencyType As Enums.FrequencyType Implements IParameterProfile.FrequencyType
            Get
                Return InternalDTO.FrequencyType
            End Get
            Set
                ' FrequencyType is compared with the plain <> operator on the enum rather than
                ' through IsEqualTo.
                If value <> InternalDTO.FrequencyType Then
                    InternalDTO.FrequencyType = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property FrequencyUnit As String Implements IParameterProfile.FrequencyUnit
            Get
                Return InternalDTO.FrequencyUnit
            End Get
            Set
                If [String].Compare(value, InternalDTO.FrequencyUnit) <> 0 Then
                    InternalDTO.FrequencyUnit = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property FrequencyValue As Decimal Implements IParameterProfile.FrequencyValue
            Get
                Return InternalDTO.FrequencyValue
            End Get
            Set
                ' FrequencyValue is a non-nullable Decimal, so the comparison here never involves
                ' Nothing.
                If Not value.IsEqualTo(InternalDTO.FrequencyValue) Then
                    InternalDTO.FrequencyValue = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' InheritAttribute uses Enums.ThreeState, not NullableBool, but it goes through the same
        ''' IsEqualTo check.
        ''' </summary>
        Public Property InheritAttribute As Enums.ThreeState Implements IParameterProfile.InheritAttribute
            Get
                Return InternalDTO.InheritAttribute
            End Get
            Set
                If Not value.IsEqualTo(InternalDTO.InheritAttribute) Then
                    InternalDTO.InheritAttribute = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property InvertFrequency As Enums.NullableBool Implements IParameterProfile.InvertFrequency
            Get
                Return InternalDTO.InvertFrequency
            End Get
            Set
                ' InvertFrequency is compared with <> directly, while the other NullableBool
                ' setters here use IsEqualTo.
                If value <> InternalDTO.InvertFrequency Then
                    InternalDTO.InvertFrequency = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property IsTemplate As Enums.NullableBool Implements IParameterProfile.IsTemplate
            Get
                Return InternalDTO.IsTemplate
            End Get
            Set
                If Not value.IsEqualTo(InternalDTO.IsTemplate) Then
                    InternalDTO.IsTemplate = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LastScheduled As System.DateTimeOffset? Implements IParameterProfile.LastScheduled
            Get
                Return InternalDTO.LastScheduled
            End Get
            Set
                ' LastScheduled uses the same instant-based Equals check as the two effective
                ' dates, so a value that differs only in offset is not written.
                If Not Equals(value, InternalDTO.LastScheduled) Then
                    InternalDTO.LastScheduled = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LogHistory As Enums.NullableBool Implements IParameterProfile.LogHistory
            Get
                Return InternalDTO.LogHistory
            End Get
            Set
                If Not value.IsEqualTo(InternalDTO.LogHistory) Then
                    InternalDTO.LogHistory = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property NeverCreateMethods As Enums.NullableBool Implements IParameterProfile.NeverCreateMethods
            Get
                Return InternalDTO.NeverCreateMethods
            End Get
            Set
                If Not value.IsEqualTo(InternalDTO.NeverCreateMethods) Then
                    InternalDTO.NeverCreateMethods = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property SampleLifeCycleID As Decimal? Implements IParameterProfile.SampleLifeCycleID
            Get
                Return InternalDTO.SampleLifeCycleID
            End Get
            Set
                ' Equals on two boxed Decimal values compares them by numeric value. Setting 1.00
                ' over a stored 1.0 is therefore skipped, and the stored scale is kept.
                If Not Equals(value, InternalDTO.SampleLifeCycleID) Then
                    InternalDTO.SampleLifeCycleID = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property Sequence As Decimal Implements IParameterProfile.Sequence
            Get
                Return InternalDTO.Sequence
            End Get
            Set
                ' Sequence is a plain Decimal, compared through IsEqualTo like the other numeric
                ' setters.
                If Not value.IsEqualTo(InternalDTO.Sequence) Then
                    InternalDTO.Sequence = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property StatusStyle1 As String Implements IParameterProfile.StatusStyle1
            Get
                Return InternalDTO.StatusStyle1
            End Get
            Set
                ' StatusStyle1 uses the same culture-sensitive String.Compare check as
                ' Description, Format and FrequencyUnit.
                If [String].Compare(value, InternalDTO.StatusStyle1) <> 0 Then
                    InternalDTO.StatusStyle1 = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property
#End Region

#Region "DOM"
        Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IParameterProfile.Attributes
            Get
                ' The getter keeps nothing between calls and asks WrapperConverter again on every
                ' read. It passes Me so the wrappers it returns are tied to this profile and its
                ' API.
                Return WrapperConverter.GetAttributes(Of RndvPpAu)(InternalDTO.Attributes, API, Me)
            End Get
        End Property

        Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IParameterProfile.AccessRights
            Get
                ' Like Attributes, this getter stores nothing itself, and it calls the converter
                ' without a type argument.
                Return WrapperConverter.GetAccessRights(InternalDTO.AccessRights, API, Me)
            End Get
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' The base class's CommitChanges hook is overridden here. The constructor accepts any
        ''' RnD.API.IAPI, but CType to RnD.API.API throws InvalidCastException at commit time if API
        ''' holds a different implementation. A profile built with such an API can be read and
        ''' edited, but saving it fails.
        ''' </summary>
        Friend Overrides Sub CommitChanges()
            CType(API, RnD.API.API).SaveParameterProfile(Me)
        End Sub
#End Region

    End Class
End Namespace
