' Carries license server data between this layer and a remote license service over WCF.
' LicenseWithSeatCountsDTO groups an array of LicenseKeyWithSeatCountsDTO under a Type string, and
' each key holds its granted seats, seat count and usage entries. Both contracts keep unknown
' incoming members in ExtensionData so they survive a round trip. They raise PropertyChanged only
' from a setter that changes the stored field. ServerLicenseManagerClient forwards every
' IServerLicenseManager call unchanged to its channel, offering each operation in a blocking form
' and a Task-returning form.
Namespace LicenseServer

    ''' <summary>
    ''' The contract name and namespace, not the class name, decide what the serializer matches on
    ''' the wire, so renaming the class is harmless but changing these values breaks exchange with
    ''' the service.
    ''' </summary>
    <Serializable(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="LicenseWithSeatCountsDTO", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces")>  _
    Public Class LicenseWithSeatCountsDTO
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' NonSerialized keeps the extension data out of classic formatter serialization, which the
        ''' Serializable attribute enables; the data contract serializer reaches it through the
        ''' ExtensionData property instead.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets a classic formatter stream that lacks this field still deserialize,
        ''' leaving the array as Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private KeysField() As LicenseKeyWithSeatCountsDTO

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TypeField As String

        ''' <summary>
        ''' Browsable false hides this property from designer property grids; the serializer still
        ''' fills it whenever incoming XML holds members this contract does not declare.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Keys() As LicenseKeyWithSeatCountsDTO()
            Get
                Return Me.KeysField
            End Get
            Set
                ' Arrays are compared by reference, so assigning a new array with the same
                ' contents raises Keys, while changing elements inside the current array raises
                ' nothing.
                If (Object.ReferenceEquals(Me.KeysField, value) <> true) Then
                    Me.KeysField = value
                    Me.RaisePropertyChanged("Keys")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Type() As String
            Get
                Return Me.TypeField
            End Get
            Set
                ' Strings are also compared by reference here: two equal strings held in separate
                ' instances count as a change and raise Type, whereas assigning the same instance
                ' again is silent.
                If (Object.ReferenceEquals(Me.TypeField, value) <> true) Then
                    Me.TypeField = value
                    Me.RaisePropertyChanged("Type")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Copying the event delegate into a local before the null test means a handler detached on
        ''' another thread between the test and the call cannot cause a null invocation;
        ''' PropertyChangedEvent is the backing field Visual Basic creates for the event.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Describes one license key: its text, the GrantedSeats and SeatCount integers, and its usage
    ''' records; the same serialization and notification rules as LicenseWithSeatCountsDTO apply.
    ''' </summary>
    <Serializable(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="LicenseKeyWithSeatCountsDTO", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces")>  _
    Public Class LicenseKeyWithSeatCountsDTO
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' Integers default to 0, so a key received without this member reports zero granted seats
        ''' rather than failing to deserialize.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private GrantedSeatsField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private KeyField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LicenseUsageField() As BaseLicenseUsageDTO

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SeatCountField As Integer

        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property GrantedSeats() As Integer
            Get
                Return Me.GrantedSeatsField
            End Get
            Set
                ' Integers compare by value: setting 5 over 5 raises nothing, while setting 6 over
                ' 5 stores 6 and raises GrantedSeats once.
                If (Me.GrantedSeatsField.Equals(value) <> true) Then
                    Me.GrantedSeatsField = value
                    Me.RaisePropertyChanged("GrantedSeats")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Key() As String
            Get
                Return Me.KeyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.KeyField, value) <> true) Then
                    Me.KeyField = value
                    Me.RaisePropertyChanged("Key")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LicenseUsage() As BaseLicenseUsageDTO()
            Get
                Return Me.LicenseUsageField
            End Get
            Set
                ' Replacing the usage array notifies listeners, editing its elements in place does
                ' not, and Nothing is accepted as a value.
                If (Object.ReferenceEquals(Me.LicenseUsageField, value) <> true) Then
                    Me.LicenseUsageField = value
                    Me.RaisePropertyChanged("LicenseUsage")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SeatCount() As Integer
            Get
                Return Me.SeatCountField
            End Get
            Set
                ' Same value test as GrantedSeats; the two counts are stored and notified
                ' independently, with no check relating one to the other.
                If (Me.SeatCountField.Equals(value) <> true) Then
                    Me.SeatCountField = value
                    Me.RaisePropertyChanged("SeatCount")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Each contract type keeps its own event and raise helper; Protected lets a subclass raise
        ''' notifications for members it adds.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' ClientBase owns the channel and opens it on first use, and the caller must close the client.
    ''' A faulted channel cannot be reused, so a new client is needed after a communication failure.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ServerLicenseManagerClient
        Inherits System.ServiceModel.ClientBase(Of IServerLicenseManager)
        Implements IServerLicenseManager

        ''' <summary>
        ''' Uses the single client endpoint configured for this contract in the application
        ''' configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Takes binding and behaviors from the named endpoint but overrides its address with the
        ''' given URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Builds the client entirely in code, with no configuration entry needed.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Blocks until the service answers with the licenses for the named database; any transport
        ''' or service fault surfaces as an exception from this call.
        ''' </summary>
        Public Function TryGrant(ByVal aDatabaseName As String) As RnDSuiteLicenses Implements IServerLicenseManager.TryGrant
            Return MyBase.Channel.TryGrant(aDatabaseName)
        End Function

        ''' <summary>
        ''' Returns a Task at once that completes when the reply arrives, sharing the same channel
        ''' as the blocking calls.
        ''' </summary>
        Public Function TryGrantAsync(ByVal aDatabaseName As String) As System.Threading.Tasks.Task(Of RnDSuiteLicenses) Implements IServerLicenseManager.TryGrantAsync
            Return MyBase.Channel.TryGrantAsync(aDatabaseName)
        End Function

        ''' <summary>
        ''' All six arguments go to the service unchanged, and the Boolean result is whatever the
        ''' service decides for that user, module and host.
        ''' </summary>
        Public Function TryGrantUserLicense(ByVal aDatabase As String, ByVal aModule As String, ByVal aUsername As String, ByVal aHost As String, ByVal aNamedUser As Boolean, ByVal aExternalUser As Boolean) As Boolean Implements IServerLicenseManager.TryGrantUserLicense
            Return MyBase.Channel.TryGrantUserLicense(aDatabase, aModule, aUsername, aHost, aNamedUser, aExternalUser)
        End Function

        Public Function TryGrantUserLicenseAsync(ByVal aDatabase As String, ByVal aModule As String, ByVal aUsername As String, ByVal aHost As String, ByVal aNamedUser As Boolean, ByVal aExternalUser As Boolean) As System.Threading.Tasks.Task(Of Boolean) Implements IServerLicenseManager.TryGrantUserLicenseAsync
            Return MyBase.Channel.TryGrantUserLicenseAsync(aDatabase, aModule, aUsername, aHost, aNamedUser, aExternalUser)
        End Function

        ''' <summary>
        ''' The array is returned as the service sends it, with no filtering or copying here.
        ''' </summary>
        Public Function GetDatabaseNames() As String() Implements IServerLicenseManager.GetDatabaseNames
            Return MyBase.Channel.GetDatabaseNames
        End Function

        Public Function GetDatabaseNamesAsync() As System.Threading.Tasks.Task(Of String()) Implements IServerLicenseManager.GetDatabaseNamesAsync
            Return MyBase.Channel.GetDatabaseNamesAsync
        End Function

        ''' <summary>
        ''' User license usage and server licenses for one database come from two separate
        ''' operations, so getting both costs two round trips.
        ''' </summary>
        Public Function GetDatabaseUserLicenses(ByVal aDatabase As String) As DatabaseLicensesWithUsageDTO Implements IServerLicenseManager.GetDatabaseUserLicenses
            Return MyBase.Channel.GetDatabaseUserLicenses(aDatabase)
        End Function

        Public Function GetDatabaseUserLicensesAsync(ByVal aDatabase As String) As System.Threading.Tasks.Task(Of DatabaseLicensesWithUsageDTO) Implements IServerLicenseManager.GetDatabaseUserLicensesAsync
            Return MyBase.Channel.GetDatabaseUserLicensesAsync(aDatabase)
        End Function

        Public Function GetDatabaseServerLicenses(ByVal aDatabase As String) As DatabaseLicensesDTO Implements IServerLicenseManager.GetDatabaseServerLicenses
            Return MyBase.Channel.GetDatabaseServerLicenses(aDatabase)
        End Function

        Public Function GetDatabaseServerLicensesAsync(ByVal aDatabase As String) As System.Threading.Tasks.Task(Of DatabaseLicensesDTO) Implements IServerLicenseManager.GetDatabaseServerLicensesAsync
            Return MyBase.Channel.GetDatabaseServerLicensesAsync(aDatabase)
        End Function

        ''' <summary>
        ''' User and server licenses share the LicenseWithSeatCountsDTO shape and differ only in
        ''' which service operation is called.
        ''' </summary>
        Public Function GetUserLicenses() As LicenseWithSeatCountsDTO() Implements IServerLicenseManager.GetUserLicenses
            Return MyBase.Channel.GetUserLicenses
        End Function

        Public Function GetUserLicensesAsync() As System.Threading.Tasks.Task(Of LicenseWithSeatCountsDTO()) Implements IServerLicenseManager.GetUserLicensesAsync
            Return MyBase.Channel.GetUserLicensesAsync
        End Function

        Public Function GetServerLicenses() As LicenseWithSeatCountsDTO() Implements IServerLicenseManager.GetServerLicenses
            Return MyBase.Channel.GetServerLicenses
        End Function

        Public Function GetServerLicensesAsync() As System.Threading.Tasks.Task(Of LicenseWithSeatCountsDTO()) Implements IServerLicenseManager.GetServerLicensesAsync
            Return MyBase.Channel.GetServerLicensesAsync
        End Function
    End Class
End Namespace
