Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF

Namespace Model


    ''' <summary>
    ''' Script-facing wrapper over a request template DTO. Identity, status and life-cycle data are
    ''' read-only. Editable fields write straight into the DTO and notify only on a real change, and
    ''' CommitChanges persists the object through the API.
    ''' </summary>
    Public Class RequestType
        Inherits CustomizationObject(Of RequestTemplateFullDTO, RndvRt)
        Implements IRequestType

        Friend Sub New()
        End Sub
        Public Sub New(aRequestTypeFullDTO As RequestTemplateFullDTO, aApi As IAPI)
            MyBase.New(aRequestTypeFullDTO, aApi)
        End Sub


        Public ReadOnly Property AllowModify As AllowModify Implements IRequestType.AllowModify
            Get
                ' AllowModify comes from HasComputedAllowModify, not the header type. CType throws
                ' InvalidCastException if the wrapped DTO does not derive from it.
                Return CType(InternalDTO, HasComputedAllowModify).AllowModify
            End Get
        End Property


        Public ReadOnly Property IsActive As NullableBool Implements IRequestType.IsActive
            Get
                ' Every header property reads the same DTO cast to RequestTemplateHeaderDTO. A DTO
                ' of another type makes each access throw.
                Return CType(InternalDTO, RequestTemplateHeaderDTO).Active
            End Get
        End Property


        Public ReadOnly Property Status As Decimal? Implements IRequestType.Status
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).Status
            End Get
        End Property

        Public ReadOnly Property LifeCycle As Decimal? Implements IRequestType.LifeCycle
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion As Decimal? Implements IRequestType.LifeCycleVersion

            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).LifeCycleVersion
            End Get
        End Property


        Public ReadOnly Property ID As Decimal? Implements IRequestType.Id
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).ID
            End Get
        End Property


        Public ReadOnly Property Version As Decimal? Implements IRequestType.Version
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).ObjectVersion
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements IRequestType.ShortDescription
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).ShortDescription
            End Get
        End Property

        Public ReadOnly Property StatusDescription As String Implements IRequestType.StatusDescription
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).StatusDescription
            End Get
        End Property


        Public ReadOnly Property LifeCycleDescription As String Implements IRequestType.LifeCycleDescription
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).LifeCycleDescription
            End Get
        End Property

        Public Property Description As String Implements IRequestType.Description
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).Description
            End Get
            Set(value As String)
                ' String.Compare is case-sensitive and treats Nothing as less than any string,
                ' including "". Changing only the case, or replacing Nothing with "", counts as a
                ' change and notifies.
                If String.Compare(value, CType(InternalDTO, RequestTemplateHeaderDTO).Description) <> 0 Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).Description = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property
        Public Property EffectiveFrom As DateTimeOffset? Implements IRequestType.EffectiveFrom
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).EffectiveFrom
            End Get
            Set(value As DateTimeOffset?)
                ' Object.Equals on DateTimeOffset values compares UTC instants, not offsets. For
                ' example, 10:00 +02:00 equals 08:00 +00:00, so assigning one over the other keeps
                ' the old offset and raises no notification. Two Nothing values are also equal.
                If Not Object.Equals(value, CType(InternalDTO, RequestTemplateHeaderDTO).EffectiveFrom) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).EffectiveFrom = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property


        Public Property EffectiveTill As DateTimeOffset? Implements IRequestType.EffectiveTill
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).EffectiveTill
            End Get
            Set(value As DateTimeOffset?)
                If Not Object.Equals(value, CType(InternalDTO, RequestTemplateHeaderDTO).EffectiveTill) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).EffectiveTill = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LastScheduled As DateTimeOffset? Implements IRequestType.LastScheduled
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).LastScheduled
            End Get
            Set(value As DateTimeOffset?)
                If Not Object.Equals(value, CType(InternalDTO, RequestTemplateHeaderDTO).LastScheduled) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).LastScheduled = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LastValue As String Implements IRequestType.LastValue
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).LastValue
            End Get
            Set(value As String)
                If String.Compare(value, CType(InternalDTO, RequestTemplateHeaderDTO).LastValue) <> 0 Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).LastValue = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property


        Public Property LabelFormat As String Implements IRequestType.LabelFormat
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).LabelFormat
            End Get
            Set(value As String)
                If String.Compare(value, CType(InternalDTO, RequestTemplateHeaderDTO).LabelFormat) <> 0 Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).LabelFormat = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property AddSampleTypeParameterProfile As ThreeState Implements IRequestType.AddSampleTypeParameterProfile
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).AddSampleTypeParameterProfile
            End Get
            Set(value As ThreeState)
                ' ThreeState values are compared with IsEqualTo rather than <>. Writing an equal
                ' state leaves the DTO untouched and notifies nobody.
                If Not value.IsEqualTo(CType(InternalDTO, RequestTemplateHeaderDTO).AddSampleTypeParameterProfile) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).AddSampleTypeParameterProfile = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ModifyReason As String Implements IRequestType.ModifyReason
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).ModifyReason
            End Get
            Set(value As String)
                If String.Compare(value, CType(InternalDTO, RequestTemplateHeaderDTO).ModifyReason) <> 0 Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).ModifyReason = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property


        Public Property FrequencyType As FrequencyType Implements IRequestType.FrequencyType
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyType
            End Get
            Set(value As FrequencyType)
                ' FrequencyType is an enum, so a plain value comparison decides whether to write
                ' and notify.
                If value <> CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyType Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyType = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property FrequencyUnit As String Implements IRequestType.FrequencyUnit
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyUnit
            End Get
            Set(value As String)
                If String.Compare(value, CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyUnit) <> 0 Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyUnit = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property
        Public Property FrequencyValue As Decimal Implements IRequestType.FrequencyValue
            Get
                Return CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyValue
            End Get
            Set(value As Decimal)
                ' The stored value is wrapped in a Decimal? so the same IsEqualTo comparison as
                ' the nullable fields applies. The value is written and notified only when that
                ' check reports a difference.
                If Not value.IsEqualTo(New Decimal?(CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyValue)) Then
                    CType(InternalDTO, RequestTemplateHeaderDTO).FrequencyValue = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Only code inside the assembly or the base class can trigger the save. Changes made
        ''' through the setters stay in the DTO until this runs.
        ''' </summary>
        Friend Overrides Sub CommitChanges()
            ' The whole wrapper is passed to SaveRequestType, not only the properties that
            ' changed.
            InstanceAPI.SaveRequestType(Me)
        End Sub
    End Class


End Namespace
