' Defines the data contracts that carry license information between a license service and its
' clients, for serialization by the WCF DataContractSerializer under one shared XML namespace.
' LicenseWithUsageDTO pairs a license's seat figures with an array of BaseLicenseUsageDTO records,
' which arrive on the wire as either ServerLicenseUsageDTO or UserLicenseUsageDTO.
' DatabaseLicensesDTO groups LicenseDTO entries under a database name. Every root class keeps
' unrecognised incoming members in ExtensionData so they survive a round trip, and raises
' PropertyChanged only when a setter actually changes the stored value. The classes hold no
' behaviour beyond that, so no call order is required.
Namespace LicenseServer

    ''' <summary>
    ''' License summary with its usage records; the contract Name and Namespace set here, not the VB
    ''' class name, are what must match the other side of the wire, so renaming the class is
    ''' harmless but editing these strings breaks interoperability.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Name]:="LicenseWithUsageDTO", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces"), _
     System.SerializableAttribute()> _
    Public Class LicenseWithUsageDTO
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Holds XML members the serializer did not recognise during deserialization and writes
        ''' them back out on the next serialization; it is excluded from [Serializable] binary
        ''' serialization, so that path drops such members.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets a [Serializable] formatter read a stream that lacks this field
        ''' without throwing; the field is then left at its default, 0 here.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private FreeSeatsField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private GrantedSeatsField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private KeyField As String

        ''' <summary>
        ''' Stored by reference; the array is neither copied nor checked for Nothing, so callers
        ''' sharing it see each other's element edits.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private LicenseUsageField() As BaseLicenseUsageDTO

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private SeatCountField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private TypeField As String

        ''' <summary>
        ''' Hidden from property grids; it is set and read by the serializer rather than by
        ''' application code.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' DataMember sits on the property, so the serializer reads and writes through these
        ''' accessors; with no Order given, members go out in alphabetical order, which is why the
        ''' backing fields are also listed alphabetically.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property FreeSeats() As Integer
            Get
                Return Me.FreeSeatsField
            End Get
            Set(ByVal value As Integer)
                ' Value comparison: setting FreeSeats to 5 when it is already 5 raises nothing,
                ' while 5 to 6 raises PropertyChanged with "FreeSeats". No range or link to
                ' GrantedSeats or SeatCount is enforced, so negative values are accepted.
                If (Me.FreeSeatsField.Equals(value) <> True) Then
                    Me.FreeSeatsField = value
                    Me.RaisePropertyChanged("FreeSeats")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property GrantedSeats() As Integer
            Get
                Return Me.GrantedSeatsField
            End Get
            Set(ByVal value As Integer)
                If (Me.GrantedSeatsField.Equals(value) <> True) Then
                    Me.GrantedSeatsField = value
                    Me.RaisePropertyChanged("GrantedSeats")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Key() As String
            Get
                Return Me.KeyField
            End Get
            Set(ByVal value As String)
                ' Strings are compared by reference, not content: assigning a different String
                ' instance holding the same text still raises "Key", while assigning Nothing when
                ' the field is already Nothing raises nothing.
                If (Object.ReferenceEquals(Me.KeyField, value) <> True) Then
                    Me.KeyField = value
                    Me.RaisePropertyChanged("Key")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property LicenseUsage() As BaseLicenseUsageDTO()
            Get
                Return Me.LicenseUsageField
            End Get
            Set(ByVal value() As BaseLicenseUsageDTO)
                ' Only replacing the whole array raises "LicenseUsage"; changing an element in
                ' place goes unnoticed here, though the element's own PropertyChanged still fires.
                If (Object.ReferenceEquals(Me.LicenseUsageField, value) <> True) Then
                    Me.LicenseUsageField = value
                    Me.RaisePropertyChanged("LicenseUsage")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property SeatCount() As Integer
            Get
                Return Me.SeatCountField
            End Get
            Set(ByVal value As Integer)
                If (Me.SeatCountField.Equals(value) <> True) Then
                    Me.SeatCountField = value
                    Me.RaisePropertyChanged("SeatCount")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Type() As String
            Get
                Return Me.TypeField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.TypeField, value) <> True) Then
                    Me.TypeField = value
                    Me.RaisePropertyChanged("Type")
                End If
            End Set
        End Property

        ''' <summary>
        ''' VB backs this event with the hidden field PropertyChangedEvent, which
        ''' RaisePropertyChanged reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Shared by every setter in this class; the name passed must match the property name
        ''' exactly, or bound listeners will refresh the wrong member or none.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Copying the delegate to a local first means a handler removed on another thread
            ' between the Nothing check and the call cannot turn the invocation into a null
            ' dereference.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Declared type of the LicenseUsage array; the two KnownType entries let the serializer
    ''' recognise ServerLicenseUsageDTO and UserLicenseUsageDTO in that array, and any further
    ''' subclass must be added here or deserializing it fails.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Name]:="BaseLicenseUsageDTO", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces"), _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(ServerLicenseUsageDTO)), _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(UserLicenseUsageDTO)), _
     System.SerializableAttribute()> _
    Public Class BaseLicenseUsageDTO
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Same round-trip store as in LicenseWithUsageDTO; derived classes inherit it rather than
        ''' declaring their own.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private DatabaseField As String

        ''' <summary>
        ''' The serializer does not run constructors, so if the message omits this member it stays
        ''' at Date.MinValue, as does FirstRecordedUsageField.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ExpirationTimeField As Date

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private FirstRecordedUsageField As Date

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private InUseField As Boolean

        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Database() As String
            Get
                Return Me.DatabaseField
            End Get
            Set(ByVal value As String)
                ' Reference comparison, as for Key above: an equal but distinct string still
                ' raises "Database".
                If (Object.ReferenceEquals(Me.DatabaseField, value) <> True) Then
                    Me.DatabaseField = value
                    Me.RaisePropertyChanged("Database")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ExpirationTime() As Date
            Get
                Return Me.ExpirationTimeField
            End Get
            Set(ByVal value As Date)
                ' Date.Equals compares ticks only, so a value with the same ticks but a different
                ' Kind is treated as unchanged and raises no event.
                If (Me.ExpirationTimeField.Equals(value) <> True) Then
                    Me.ExpirationTimeField = value
                    Me.RaisePropertyChanged("ExpirationTime")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property FirstRecordedUsage() As Date
            Get
                Return Me.FirstRecordedUsageField
            End Get
            Set(ByVal value As Date)
                If (Me.FirstRecordedUsageField.Equals(value) <> True) Then
                    Me.FirstRecordedUsageField = value
                    Me.RaisePropertyChanged("FirstRecordedUsage")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property InUse() As Boolean
            Get
                Return Me.InUseField
            End Get
            Set(ByVal value As Boolean)
                ' Boolean value comparison; toggling False to True raises "InUse", assigning True
                ' again raises nothing.
                If (Me.InUseField.Equals(value) <> True) Then
                    Me.InUseField = value
                    Me.RaisePropertyChanged("InUse")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected so subclasses such as UserLicenseUsageDTO can raise the inherited event for
        ''' their own properties.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Adds no members; its separate contract name is what the serializer writes as the element's
    ''' type, so receivers can tell server usage from user usage within one array.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Name]:="ServerLicenseUsageDTO", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces"), _
     System.SerializableAttribute()> _
    Public Class ServerLicenseUsageDTO
        Inherits BaseLicenseUsageDTO
    End Class

    ''' <summary>
    ''' Usage record that also names a user; it inherits every base member and its extension data,
    ''' adding only User.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Name]:="UserLicenseUsageDTO", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces"), _
     System.SerializableAttribute()> _
    Public Class UserLicenseUsageDTO
        Inherits BaseLicenseUsageDTO

        ''' <summary>
        ''' Absent from older streams, it is left as Nothing rather than causing a failure.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private UserField As String

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property User() As String
            Get
                Return Me.UserField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.UserField, value) <> True) Then
                    Me.UserField = value
                    ' Goes through the base class's RaisePropertyChanged, so listeners attached to
                    ' the inherited PropertyChanged event receive "User" too.
                    Me.RaisePropertyChanged("User")
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One database together with its licenses; it does not derive from or reference the usage
    ''' classes, and its contract name must match the service side like the others.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Name]:="DatabaseLicensesDTO", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces"), _
     System.SerializableAttribute()> _
    Public Class DatabaseLicensesDTO
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private DatabaseNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private InUseField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private IsDefaultField As Boolean

        ''' <summary>
        ''' Array of LicenseDTO kept by reference; in-place edits do not raise "Licenses", only
        ''' assigning a new array does.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private LicensesField() As LicenseDTO

        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property DatabaseName() As String
            Get
                Return Me.DatabaseNameField
            End Get
            Set(ByVal value As String)
                ' Reference comparison, so reassigning the same text as a new string still raises
                ' "DatabaseName".
                If (Object.ReferenceEquals(Me.DatabaseNameField, value) <> True) Then
                    Me.DatabaseNameField = value
                    Me.RaisePropertyChanged("DatabaseName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property InUse() As Boolean
            Get
                Return Me.InUseField
            End Get
            Set(ByVal value As Boolean)
                If (Me.InUseField.Equals(value) <> True) Then
                    Me.InUseField = value
                    Me.RaisePropertyChanged("InUse")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property IsDefault() As Boolean
            Get
                Return Me.IsDefaultField
            End Get
            Set(ByVal value As Boolean)
                ' Nothing here prevents several DatabaseLicensesDTO instances in one collection
                ' from all having IsDefault True; any such rule lies outside these classes.
                If (Me.IsDefaultField.Equals(value) <> True) Then
                    Me.IsDefaultField = value
                    Me.RaisePropertyChanged("IsDefault")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Licenses() As LicenseDTO()
            Get
                Return Me.LicensesField
            End Get
            Set(ByVal value() As LicenseDTO)
                If (Object.ReferenceEquals(Me.LicensesField, value) <> True) Then
                    Me.LicensesField = value
                    Me.RaisePropertyChanged("Licenses")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A single license without usage detail; it shares several member names with
    ''' LicenseWithUsageDTO but is a separate contract with no seat-usage figures.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Name]:="LicenseDTO", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces"), _
     System.SerializableAttribute()> _
    Public Class LicenseDTO
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ExpirationTimeField As Date

        ''' <summary>
        ''' Serialized as "FirstUsage", a different member name from FirstRecordedUsage in the usage
        ''' contract, so the two cannot be exchanged for one another by the serializer.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private FirstUsageField As Date

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private InUseField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private KeyField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private SeatCountField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private TypeField As String

        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ExpirationTime() As Date
            Get
                Return Me.ExpirationTimeField
            End Get
            Set(ByVal value As Date)
                ' Tick comparison as in BaseLicenseUsageDTO.ExpirationTime; an unchanged tick
                ' count raises nothing regardless of Kind.
                If (Me.ExpirationTimeField.Equals(value) <> True) Then
                    Me.ExpirationTimeField = value
                    Me.RaisePropertyChanged("ExpirationTime")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property FirstUsage() As Date
            Get
                Return Me.FirstUsageField
            End Get
            Set(ByVal value As Date)
                If (Me.FirstUsageField.Equals(value) <> True) Then
                    Me.FirstUsageField = value
                    Me.RaisePropertyChanged("FirstUsage")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property InUse() As Boolean
            Get
                Return Me.InUseField
            End Get
            Set(ByVal value As Boolean)
                If (Me.InUseField.Equals(value) <> True) Then
                    Me.InUseField = value
                    Me.RaisePropertyChanged("InUse")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Key() As String
            Get
                Return Me.KeyField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.KeyField, value) <> True) Then
                    Me.KeyField = value
                    Me.RaisePropertyChanged("Key")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property SeatCount() As Integer
            Get
                Return Me.SeatCountField
            End Get
            Set(ByVal value As Integer)
                ' Value comparison; the count is not checked against anything, so 0 or negative
                ' values are stored and reported like any other.
                If (Me.SeatCountField.Equals(value) <> True) Then
                    Me.SeatCountField = value
                    Me.RaisePropertyChanged("SeatCount")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Type() As String
            Get
                Return Me.TypeField
            End Get
            Set(ByVal value As String)
                ' Reference comparison on the string, matching the other String setters in this
                ' document.
                If (Object.ReferenceEquals(Me.TypeField, value) <> True) Then
                    Me.TypeField = value
                    Me.RaisePropertyChanged("Type")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Same local-copy pattern as the other classes, each of which has its own separate
            ' event and raise method.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

End Namespace
