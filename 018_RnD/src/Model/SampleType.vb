Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Model
    ''' <summary>
    ''' Script-facing wrapper over a sample type record. Each setter writes to the DTO and raises a
    ''' change notification only when the value actually differs, and CommitChanges sends the whole
    ''' object to SaveSampleType.
    ''' </summary>
    Public Class SampleType
        Inherits CustomizationObject(Of SampleTypeFullDTO, RndvSt)
        Implements ISampleType

        ''' <summary>
        ''' Takes neither a DTO nor an API and does nothing itself; being Friend, only code in this
        ''' assembly can create a wrapper this way.
        ''' </summary>
        Friend Sub New()

        End Sub

        Public Sub New(aSampleTypeFullDTO As SampleTypeFullDTO, aApi As API.IAPI)
            ' The DTO and API are handed to the base class, and every member of this class reaches
            ' them afterwards only through InternalDTO and InstanceAPI, so the class declares no
            ' fields of its own.
            MyBase.New(aSampleTypeFullDTO, aApi)
        End Sub

        ''' <summary>
        ''' Every property below reads from InternalDTO on each call, so it reflects changes made to
        ''' the DTO since the wrapper was created.
        ''' </summary>
        Public ReadOnly Property AllowModify As AllowModify Implements ISampleType.AllowModify
            Get
                ' AllowModify is only reported here; none of the setters below consult it before
                ' writing to the DTO.
                Return InternalDTO.AllowModify
            End Get
        End Property

        Public ReadOnly Property IsActive As NullableBool Implements ISampleType.IsActive
            Get
                ' The public name IsActive maps to the DTO member Active, so a search for IsActive
                ' on the DTO finds nothing.
                Return InternalDTO.Active
            End Get
        End Property

        Public ReadOnly Property Status As Decimal? Implements ISampleType.Status
            Get
                Return InternalDTO.Status
            End Get
        End Property

        ''' <summary>
        ''' This implements ILifeCycle.LifeCycle but reads the DTO's LifeCycleId member.
        ''' </summary>
        Public ReadOnly Property LifeCycle As Decimal? Implements Global.RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle.LifeCycle
            Get
                ' Together with LifeCycleVersion, this is declared against
                ' ICustomizationObjectWithLifeCycle rather than ISampleType, and the getter
                ' returns the DTO's LifeCycle member as it stands.
                Return InternalDTO.LifeCycle
            End Get
        End Property

        Public ReadOnly Property LifeCycleVersion As Decimal? Implements Global.RnD.Model.Interfaces.ICustomizationObjectWithLifeCycle.LifeCycleVersion
            Get
                Return InternalDTO.LifeCycleVersion
            End Get
        End Property

        Public ReadOnly Property ID As Decimal? Implements ISampleType.Id
            Get
                Return InternalDTO.Id
            End Get
        End Property

        Public ReadOnly Property Version As Decimal? Implements ISampleType.Version
            Get
                ' Version comes from the DTO's ObjectVersion, not from a member named Version.
                Return InternalDTO.ObjectVersion
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements ISampleType.ShortDescription
            Get
                Return InternalDTO.ShortDescription
            End Get
        End Property

        Public ReadOnly Property StatusDescription As String Implements ISampleType.StatusDescription
            Get
                Return InternalDTO.StatusDescription
            End Get
        End Property

        ''' <summary>
        ''' Implemented through the fully qualified Global.RnD.Model.ISampleType name, while the
        ''' other members use the imported ISampleType.
        ''' </summary>
        Public ReadOnly Property LifeCycleDescription As String Implements Global.RnD.Model.ISampleType.LifeCycleDescription
            Get
                Return InternalDTO.LifeCycleDescription
            End Get
        End Property

        Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements ISampleType.AccessRight
            Get
                Return InternalDTO.AccessRight
            End Get
        End Property

        Public Property Description As String Implements ISampleType.Description
            Get
                Return InternalDTO.Description
            End Get
            Set(value As String)
                ' String.Compare is case-sensitive and uses the current culture. Nothing compares
                ' equal to Nothing but below any string, so setting "" over Nothing counts as a
                ' change.
                If String.Compare(value, InternalDTO.Description) <> 0 Then
                    InternalDTO.Description = value
                    ' The notification is raised after the DTO holds the new value, so handlers
                    ' that read the property back see the updated value.
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ShelfLifeValue As Decimal? Implements ISampleType.ShelfLifeValue
            Get
                Return InternalDTO.ShelfLifeValue
            End Get
            Set(value As Decimal?)
                ' The Decimal? comparison goes through the IsEqualTo extension from the imported
                ' ExtensionMethods, not Object.Equals as in the date setters.
                If Not value.IsEqualTo(InternalDTO.ShelfLifeValue) Then
                    ' Unlike the other nullable setters, this assigns value.Value, so reaching
                    ' this line with a Nothing value throws InvalidOperationException instead of
                    ' clearing the stored shelf life.
                    InternalDTO.ShelfLifeValue = value.Value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ShelfLifeUnit As String Implements ISampleType.ShelfLifeUnit
            Get
                Return InternalDTO.ShelfLifeUnit
            End Get
            Set(value As String)
                ' Same rule as Description: with ShelfLifeUnit "Days", setting "days" counts as a
                ' change and notifies, because the default compare is case-sensitive.
                If String.Compare(value, InternalDTO.ShelfLifeUnit) <> 0 Then
                    InternalDTO.ShelfLifeUnit = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property EffectiveFrom As DateTimeOffset? Implements ISampleType.EffectiveFrom
            Get
                Return InternalDTO.EffectiveFrom
            End Get
            Set(value As DateTimeOffset?)
                ' Object.Equals on boxed DateTimeOffset values compares the UTC instant. Setting
                ' 10:00 +02:00 over 08:00 +00:00 is treated as no change, so the new offset is not
                ' stored.
                If Not Object.Equals(value, InternalDTO.EffectiveFrom) Then
                    InternalDTO.EffectiveFrom = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property EffectiveTill As DateTimeOffset? Implements ISampleType.EffectiveTill
            Get
                Return InternalDTO.EffectiveTill
            End Get
            Set(value As DateTimeOffset?)
                ' Same instant-based compare as EffectiveFrom: Nothing over Nothing is no change,
                ' while Nothing over a stored date is a change that clears it and notifies.
                If Not Object.Equals(value, InternalDTO.EffectiveTill) Then
                    InternalDTO.EffectiveTill = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LastScheduled As DateTimeOffset? Implements ISampleType.LastScheduled
            Get
                Return InternalDTO.LastScheduled
            End Get
            Set(value As DateTimeOffset?)
                ' LastScheduled follows the same Object.Equals rule, so only a different instant
                ' or a switch to or from Nothing is written.
                If Not Object.Equals(value, InternalDTO.LastScheduled) Then
                    InternalDTO.LastScheduled = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LastValue As String Implements ISampleType.LastValue
            Get
                Return InternalDTO.LastValue
            End Get
            Set(value As String)
                ' LastValue uses the same case-sensitive String.Compare, so a value that differs
                ' only in case is stored and notified.
                If String.Compare(value, InternalDTO.LastValue) <> 0 Then
                    InternalDTO.LastValue = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property LabelFormat As String Implements ISampleType.LabelFormat
            Get
                Return InternalDTO.LabelFormat
            End Get
            Set(value As String)
                ' LabelFormat is compared the same way; an unchanged format leaves the DTO and
                ' listeners untouched.
                If String.Compare(value, InternalDTO.LabelFormat) <> 0 Then
                    InternalDTO.LabelFormat = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property AllowAnyParameterProfile As NullableBool Implements ISampleType.AllowAnyParameterProfile
            Get
                Return InternalDTO.AllowAnyParameterProfile
            End Get
            Set(value As NullableBool)
                ' NullableBool equality is left to the IsEqualTo extension; when it reports equal,
                ' nothing is written and no notification is raised.
                If Not value.IsEqualTo(InternalDTO.AllowAnyParameterProfile) Then
                    InternalDTO.AllowAnyParameterProfile = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property ModifyReason As String Implements ISampleType.ModifyReason
            Get
                Return InternalDTO.ModifyReason
            End Get
            Set(value As String)
                ' ModifyReason is written like any other field; nothing in this class requires it
                ' to be set before CommitChanges.
                If String.Compare(value, InternalDTO.ModifyReason) <> 0 Then
                    InternalDTO.ModifyReason = value
                    Me.NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' FrequencyType, FrequencyUnit and FrequencyValue follow the same compare-then-notify rule
        ''' as the other setters, each compared on its own.
        ''' </summary>
        Public Property FrequencyType As FrequencyType Implements ISampleType.FrequencyType
            Get
                Return InternalDTO.FrequencyType
            End Get
            Set(value As FrequencyType)
                ' FrequencyType is compared with a plain enum inequality, so no extension helper
                ' is involved.
                If value <> InternalDTO.FrequencyType Then
                    InternalDTO.FrequencyType = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property FrequencyUnit As String Implements ISampleType.FrequencyUnit
            Get
                Return InternalDTO.FrequencyUnit
            End Get
            Set(value As String)
                If String.Compare(value, InternalDTO.FrequencyUnit) <> 0 Then
                    InternalDTO.FrequencyUnit = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property FrequencyValue As Decimal Implements ISampleType.FrequencyValue
            Get
                Return InternalDTO.FrequencyValue
            End Get
            Set(value As Decimal)
                ' FrequencyValue is non-nullable, so unlike ShelfLifeValue there is no Nothing
                ' case here; IsEqualTo alone decides whether the write happens.
                If Not value.IsEqualTo(InternalDTO.FrequencyValue) Then
                    InternalDTO.FrequencyValue = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Saves this sample type through the API instance it was created with.
        ''' </summary>
        Friend Overrides Sub CommitChanges()
            ' Passes the wrapper itself, so SaveSampleType receives whatever the setters have put
            ' into the DTO; the setters alone never save anything, and nothing here resets the DTO
            ' or change state after the call.
            Me.InstanceAPI.SaveSampleType(Me)
        End Sub
    End Class
End Namespace
