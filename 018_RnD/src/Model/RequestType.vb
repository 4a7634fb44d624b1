' Wraps a request template DTO held by the CustomizationObject base as InternalDTO, exposing some
' fields read-only and others as editable properties. Each setter compares the incoming value with
' the current one and, only when they differ, writes it through a RequestTemplateHeaderDTO cast
' and calls NotifyPropertyChanged, so setting the same value twice raises a single notification.
' Edits change only the in-memory DTO; CommitChanges hands the whole object to the API given at
' construction for saving.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF

Namespace Model


    ''' <summary>
    ''' The DTO type and RndvRt are the generic arguments of CustomizationObject, which supplies
    ''' InternalDTO, InstanceAPI and NotifyPropertyChanged used throughout.
    ''' </summary>
    Public Class RequestType
        Inherits CustomizationObject(Of RequestTemplateFullDTO, RndvRt)
        Implements IRequestType

        ''' <summary>
        ''' Callable only inside this assembly and passes no DTO or API to the base, unlike the
        ''' public constructor below.
        ''' </summary>
        Friend Sub New()
        End Sub
        Public Sub New(aRequestTypeFullDTO As RequestTemplateFullDTO, aApi As IAPI)
            ' The DTO and API given here become InternalDTO and InstanceAPI, which every property
            ' and CommitChanges read.
            MyBase.New(aRequestTypeFullDTO, aApi)
        End Sub


        Public ReadOnly Property AllowModify As AllowModify Implements IRequestType.AllowModify
            Get
                ' AllowModify is not read from the DTO type itself but through a cast to
                ' HasComputedAllowModify, so this throws InvalidCastException if InternalDTO is
                ' not that type.
                Return CType(InternalDTO, HasComputedAllowModify).AllowModify
            End Get
        End Property


        ''' <summary>
        ''' IsActive through LifeCycleDescription pass DTO fields straight through and have no
        ''' setters, so this wrapper offers no way to change them or notify about them.
        ''' </summary>
        Public ReadOnly Property IsActive As NullableBool Implements IRequestType.IsActive
            Get
                Return InternalDTO.Active
            End Get
        End Property


        Public ReadOnly Property Status As Decimal? Implements IRequestType.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        Public ReadOnly Property LifeCycle As Decimal? Implements IRequestType.LifeCycle
            Get
                Return InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IRequestType.LifeCycleVersion

            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property


        Public ReadOnly Property ID As Decimal? Implements IRequestType.Id
            Get
                Return InternalDTO.ID
            End Get
        End Property


        Public ReadOnly Property Version As Decimal? Implements IRequestType.Version
            Get
                ' Version reports the DTO's ObjectVersion, which is separate from LifeCycleVersion
                ' above.
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements IRequestType.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        Public ReadOnly Property StatusDescription As String Implements IRequestType.StatusDescription
            Get
                Return InternalDTO.StatusDescription
            End Get
        End Property


        Public ReadOnly Property LifeCycleDescription As String Implements IRequestType.LifeCycleDescription
            Get
                Return InternalDTO.LifeCycleDescription
            End Get
        End Property

        Public Property Description As String Implements IRequestType.Description
            Get
                Return InternalDTO.Description
            End Get
            Set(value As String)
                ' String.Compare is case-sensitive and culture-aware and ranks Nothing below every
                ' string, so "abc" to "ABC" and Nothing to an empty string both count as changes,
                ' while Nothing to Nothing does not.
                If String.Compare(value, InternalDTO.Description) <> 0 Then
                    ' The write goes through RequestTemplateHeaderDTO; if InternalDTO is not that
                    ' type the cast throws before any notification is raised.
                    CType(InternalDTO, RequestTemplateHeaderDTO).Description = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property
        Public Property EffectiveFrom As DateTimeOffset? Implements IRequestType.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
            Set(value As DateTimeOffset?)
                ' Object.Equals on the nullable values treats two Nothing values as equal and
                ' Nothing versus a date as different; DateTimeOffset equality compares instants,
                ' so replacing 10:00 +02:00 with 08:00 +00:00 is seen as no change and the stored
                ' offset stays as it was.
                If Not Object.Equals(value, InternalDTO.EffectiveFrom) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).EffectiveFrom = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property


        Public Property EffectiveTill As DateTimeOffset? Implements IRequestType.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
            Set(value As DateTimeOffset?)
                If Not Object.Equals(value, InternalDTO.EffectiveTill) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).EffectiveTill = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LastScheduled As DateTimeOffset? Implements IRequestType.LastScheduled
            Get
                Return InternalDTO.LastScheduled
            End Get
            Set(value As DateTimeOffset?)
                If Not Object.Equals(value, InternalDTO.LastScheduled) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).LastScheduled = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LastValue As String Implements IRequestType.LastValue
            Get
                Return InternalDTO.LastValue
            End Get
            Set(value As String)
                ' Same String.Compare rule as Description, so a case-only edit is written and
                ' notified.
                If String.Compare(value, InternalDTO.LastValue) <> 0 Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).LastValue = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property


        Public Property LabelFormat As String Implements IRequestType.LabelFormat
            Get
                Return InternalDTO.LabelFormat
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.LabelFormat) <> 0 Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).LabelFormat = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property AddSampleTypeParameterProfile As ThreeState Implements IRequestType.AddSampleTypeParameterProfile
            Get
                Return InternalDTO.AddSampleTypeParameterProfile
            End Get
            Set(value As ThreeState)
                ' The ThreeState comparison goes through the IsEqualTo extension rather than the
                ' equality operator.
                If Not value.IsEqualTo(InternalDTO.AddSampleTypeParameterProfile) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).AddSampleTypeParameterProfile = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ModifyReason As String Implements IRequestType.ModifyReason
            Get
                Return InternalDTO.ModifyReason
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.ModifyReason) <> 0 Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).ModifyReason = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property


        Public Property FrequencyType As FrequencyType Implements IRequestType.FrequencyType
            Get
                Return InternalDTO.FrequencyType
            End Get
            Set(value As FrequencyType)
                ' Enum values compare directly here, so any different member counts as a change.
                If value <> InternalDTO.FrequencyType Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyType = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property FrequencyUnit As String Implements IRequestType.FrequencyUnit
            Get
                Return InternalDTO.FrequencyUnit
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.FrequencyUnit) <> 0 Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyUnit = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property
        Public Property FrequencyValue As Decimal Implements IRequestType.FrequencyValue
            Get
                Return InternalDTO.FrequencyValue
            End Get
            Set(value As Decimal)
                ' The current value is wrapped as Decimal? so it can be passed to IsEqualTo, which
                ' is given a nullable argument here.
                If Not value.IsEqualTo(New Decimal?(InternalDTO.FrequencyValue)) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyValue = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property
        Friend Overrides Sub CommitChanges()
            ' Persisting is delegated entirely to SaveRequestType with this wrapper, so none of
            ' the setters above reach storage until this runs.
            InstanceAPI.SaveRequestType(Me)
        End Sub
    End Class


End Namespace
