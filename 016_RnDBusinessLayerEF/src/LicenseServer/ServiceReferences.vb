' Defines two client-side data contract types for license information exchanged with a license
' service: a per-suite license record and a per-database usage record. Each type keeps its state
' in private fields and exposes them through DataMember properties. Those setters store a new
' value and raise PropertyChanged only when it differs from the stored one. ExtensionData keeps
' elements the contract does not know, so they are written back out on reserialization. The
' license record also implements IRnDSuiteLicenses: its interface members read the backing fields
' directly and, with one exception, write back through the DataMember properties, so callers using
' the interface get the same change notifications as callers using the class. The contract Name
' and Namespace attributes must match what the service sends for the data contract serializer to
' map incoming data onto these types.
Imports System.CodeDom.Compiler
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports RnD.Common

Namespace LicenseServer

    '*******************************************************************************************************
    '******************************   LicenseServer ServiceProxy classes   *********************************
    '*******************************************************************************************************


    ' Note: Generated code may require at least .NET Framework 4.5 or .NET Core/Standard 2.0.
    <Serializable()>
    <DebuggerStepThrough()>
    <GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>
    <DataContractAttribute(Name:="RnDSuiteLicenses", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces")>
    Public Class RnDSuiteLicenses
        Inherits Object
        Implements IRnDSuiteLicenses, IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Marked NonSerialized, so formatter-based serialization driven by the Serializable
        ''' attribute skips this field and it comes back as Nothing on that path; only the data
        ''' contract round trip through ExtensionData preserves unknown members.
        ''' </summary>
        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        ''' <summary>
        ''' OptionalField, here and on every field below, lets formatter-based deserialization
        ''' accept a stream that lacks the field instead of failing; a missing Boolean stays False,
        ''' a missing Integer stays 0 and a missing String stays Nothing.
        ''' </summary>
        <OptionalField()>
        Private DisclaimerNeededField As Boolean

        ''' <summary>
        ''' Holds the string assigned through Owner; it starts as Nothing until the contract
        ''' supplies a value or a caller sets one.
        ''' </summary>
        <OptionalField()>
        Private OwnerField As String

        <OptionalField()>
        Private RnDSuiteChartsField As Boolean

        <OptionalField()>
        Private RnDSuiteEqMgtField As Boolean

        ''' <summary>
        ''' This count has no Boolean switch of its own, unlike most suite modules, and is the only
        ''' field whose interface setter assigns it without going through its DataMember property.
        ''' </summary>
        <OptionalField()>
        Private RnDSuiteExternalNamedUsersField As Integer

        <OptionalField()>
        Private RnDSuiteFoundationField As Boolean

        ''' <summary>
        ''' The Fwb fields back the interface members named FormulaMgt, so a search for the
        ''' interface name will not find these field names.
        ''' </summary>
        <OptionalField()>
        Private RnDSuiteFwbConcurrentUsersField As Integer

        <OptionalField()>
        Private RnDSuiteFwbNamedUsersField As Integer

        <OptionalField()>
        Private RnDSuiteGMPField As Boolean

        <OptionalField()>
        Private RnDSuiteGSMField As Boolean

        <OptionalField()>
        Private RnDSuiteQualityManagementField As Boolean

        <OptionalField()>
        Private RnDSuiteQualityMgtConcurrentUsersField As Integer

        <OptionalField()>
        Private RnDSuiteQualityMgtNamedUsersField As Integer

        <OptionalField()>
        Private RnDSuiteQualityTaskField As Boolean

        <OptionalField()>
        Private RnDSuiteQualityTaskConcurrentUsersField As Integer

        <OptionalField()>
        Private RnDSuiteReportingField As Boolean

        <OptionalField()>
        Private RnDSuiteReportingConcurrentUsersField As Integer

        <OptionalField()>
        Private RnDSuiteSCCField As Boolean

        ''' <summary>
        ''' Four Spec Mgt counters are kept apart (concurrent or named, users or consumers); each
        ''' one maps to its own interface member, and swapping two of them would give a wrong count
        ''' with no error.
        ''' </summary>
        <OptionalField()>
        Private RnDSuiteSpecMgtConcurrentConsumerField As Integer

        <OptionalField()>
        Private RnDSuiteSpecMgtConcurrentUsersField As Integer

        <OptionalField()>
        Private RnDSuiteSpecMgtNamedConsumerField As Integer

        <OptionalField()>
        Private RnDSuiteSpecMgtNamedUsersField As Integer

        <OptionalField()>
        Private RnDSuiteSpecificationManagementField As Boolean

        ''' <summary>
        ''' Raised by RaisePropertyChanged with the DataMember property name; if nothing is
        ''' subscribed, RaiseEvent does nothing, so setters can call it unconditionally.
        ''' </summary>
        Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The explicit interface members are Private, so they are reachable only through an
        ''' IRnDSuiteLicenses reference. The getter reads the field, and the setter routes through
        ''' the public DataMember property so its change check and notification apply. For example,
        ''' setting True when the field is already True raises nothing.
        ''' </summary>
        Private Property IRnDSuiteLicenses_DisclaimerNeeded As Boolean Implements IRnDSuiteLicenses.DisclaimerNeeded
            Get
                Return DisclaimerNeededField
            End Get
            Set(ByVal value As Boolean)
                DisclaimerNeeded = value
            End Set
        End Property

        ''' <summary>
        ''' Writes through Owner, so the reference comparison in that setter decides whether
        ''' PropertyChanged fires for a string set through the interface.
        ''' </summary>
        Private Property IRnDSuiteLicenses_Owner As String Implements IRnDSuiteLicenses.Owner
            Get
                Return OwnerField
            End Get
            Set(ByVal value As String)
                Owner = value
            End Set
        End Property

        Private Property IRnDSuiteLicenses_RnDSuiteCharts As Boolean Implements IRnDSuiteLicenses.RnDSuiteCharts
            Get
                Return RnDSuiteChartsField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteCharts = value
            End Set
        End Property

        Private Property IRnDSuiteLicenses_RnDSuiteEqMgt As Boolean Implements IRnDSuiteLicenses.RnDSuiteEqMgt
            Get
                Return RnDSuiteEqMgtField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteEqMgt = value
            End Set
        End Property

        Private Property IRnDSuiteLicenses_RnDSuiteQualityManagement As Boolean Implements IRnDSuiteLicenses.RnDSuiteQualityManagement
            Get
                Return RnDSuiteQualityManagementField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteQualityManagement = value
            End Set
        End Property

        Private Property IRnDSuiteLicenses_RnDSuiteReporting As Boolean Implements IRnDSuiteLicenses.RnDSuiteReporting
            Get
                Return RnDSuiteReportingField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteReporting = value
            End Set
        End Property

        Private Property IRnDSuiteLicenses_RnDSuiteQualityTask As Boolean Implements IRnDSuiteLicenses.RnDSuiteQualityTask
            Get
                Return RnDSuiteQualityTaskField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteQualityTask = value
            End Set
        End Property

        Private Property IRnDSuiteLicenses_RnDSuiteSpecificationManagement As Boolean Implements IRnDSuiteLicenses.RnDSuiteSpecificationManagement
            Get
                Return RnDSuiteSpecificationManagementField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteSpecificationManagement = value
            End Set
        End Property

        Private Property IRnDSuiteLicenses_RnDSuiteGMP As Boolean Implements IRnDSuiteLicenses.RnDSuiteGMP
            Get
                Return RnDSuiteGMPField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteGMP = value
            End Set
        End Property

        Private Property IRnDSuiteLicenses_RnDSuiteGSM As Boolean Implements IRnDSuiteLicenses.RnDSuiteGSM
            Get
                Return RnDSuiteGSMField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteGSM = value
            End Set
        End Property

        ''' <summary>
        ''' Public but not a DataMember, so it is never serialized under its own name; it is another
        ''' view of the SpecMgtNamedUsers field. Setting it from 0 to 3 raises PropertyChanged with
        ''' the name "RnDSuiteSpecMgtNamedUsers", not "SpecificationMgtNamedUser", so listeners
        ''' bound to this name are not notified.
        ''' </summary>
        Public Property SpecificationMgtNamedUser As Integer Implements IRnDSuiteLicenses.SpecificationMgtNamedUser
            Get
                Return RnDSuiteSpecMgtNamedUsersField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteSpecMgtNamedUsers = value
            End Set
        End Property

        Private Property IRnDSuiteLicenses_RnDSuiteFoundation As Boolean Implements IRnDSuiteLicenses.RnDSuiteFoundation
            Get
                Return RnDSuiteFoundationField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteFoundation = value
            End Set
        End Property

        ''' <summary>
        ''' The interface spells the member Scc while the field and DataMember use SCC; the mapping
        ''' is done here by the Implements clause, not by name matching.
        ''' </summary>
        Private Property IRnDSuiteLicenses_RnDSuiteScc As Boolean Implements IRnDSuiteLicenses.RnDSuiteScc
            Get
                Return RnDSuiteSCCField
            End Get
            Set(ByVal value As Boolean)
                RnDSuiteSCC = value
            End Set
        End Property

        ''' <summary>
        ''' Maps the interface's Client wording onto the field's Users wording; a change raises
        ''' "RnDSuiteQualityMgtConcurrentUsers".
        ''' </summary>
        Public Property QualityMgtConcurrentClient As Integer Implements IRnDSuiteLicenses.QualityMgtConcurrentClient
            Get
                Return RnDSuiteQualityMgtConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteQualityMgtConcurrentUsers = value
            End Set
        End Property

        Public Property QualityMgtNamedUser As Integer Implements IRnDSuiteLicenses.QualityMgtNamedUser
            Get
                Return RnDSuiteQualityMgtNamedUsersField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteQualityMgtNamedUsers = value
            End Set
        End Property

        Public Property SpecificationMgtConcurrentClient As Integer Implements IRnDSuiteLicenses.SpecificationMgtConcurrentClient
            Get
                Return RnDSuiteSpecMgtConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteSpecMgtConcurrentUsers = value
            End Set
        End Property

        Public Property SpecificationMgtConcurrentConsumer As Integer Implements IRnDSuiteLicenses.SpecificationMgtConcurrentConsumer
            Get
                Return RnDSuiteSpecMgtConcurrentConsumerField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteSpecMgtConcurrentConsumer = value
            End Set
        End Property

        Public Property SpecificationMgtNamedConsumer As Integer Implements IRnDSuiteLicenses.SpecificationMgtNamedConsumer
            Get
                Return RnDSuiteSpecMgtNamedConsumerField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteSpecMgtNamedConsumer = value
            End Set
        End Property

        ''' <summary>
        ''' FormulaMgt on the interface corresponds to the Fwb field; setting 5 when the field holds
        ''' 0 stores 5 and raises "RnDSuiteFwbConcurrentUsers".
        ''' </summary>
        Public Property FormulaMgtConcurrentClient As Integer Implements IRnDSuiteLicenses.FormulaMgtConcurrentClient
            Get
                Return RnDSuiteFwbConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteFwbConcurrentUsers = value
            End Set
        End Property

        Public Property FormulaMgtNamedUser As Integer Implements IRnDSuiteLicenses.FormulaMgtNamedUser
            Get
                Return RnDSuiteFwbNamedUsersField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteFwbNamedUsers = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the same field as the RnDSuiteQualityTaskConcurrentUsers DataMember, so
        ''' the two properties always report the same value.
        ''' </summary>
        Public Property QualityTaskConcurrentClient As Integer Implements IRnDSuiteLicenses.QualityTaskConcurrentClient
            Get
                Return RnDSuiteQualityTaskConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteQualityTaskConcurrentUsers = value
            End Set
        End Property

        Public Property ReportingConcurrentClient As Integer Implements IRnDSuiteLicenses.ReportingConcurrentClient
            Get
                Return RnDSuiteReportingConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteReportingConcurrentUsers = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike every other interface setter in this class, this one assigns the backing field
        ''' directly and skips the RnDSuiteExternalNamedUsers property, so no PropertyChanged event
        ''' is raised when the value is changed this way.
        ''' </summary>
        Public Property ExternalNamedUser As Integer Implements IRnDSuiteLicenses.ExternalNamedUser
            Get
                Return RnDSuiteExternalNamedUsersField
            End Get
            Set(ByVal value As Integer)
                RnDSuiteExternalNamedUsersField = value
            End Set
        End Property

        ''' <summary>
        ''' The data contract serializer fills this with members found in incoming data that the
        ''' contract does not declare, and writes them back on serialization, so data from a newer
        ''' contract survives a read-modify-write cycle. Replacing or clearing it discards that
        ''' data.
        ''' </summary>
        Public Property ExtensionData As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' DataMember exposes this property, not the field, to the data contract serializer, so
        ''' deserialization also goes through this setter and raises PropertyChanged for each value
        ''' that differs from the default.
        ''' </summary>
        <DataMemberAttribute()>
        Public Property DisclaimerNeeded As Boolean
            Get
                Return Me.DisclaimerNeededField
            End Get
            Set(ByVal value As Boolean)
                ' The Equals check means assigning the current value is a no-op; only a real
                ' change from False to True or back updates the field and notifies listeners.
                If (Me.DisclaimerNeededField.Equals(value) <> True) Then
                    Me.DisclaimerNeededField = value
                    Me.RaisePropertyChanged("DisclaimerNeeded")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property Owner As String
            Get
                Return Me.OwnerField
            End Get
            Set(ByVal value As String)
                ' Strings are compared by reference, not by content. Assigning a different String
                ' instance with the same text still raises PropertyChanged, while assigning the
                ' very same instance, or Nothing when the field is already Nothing, raises
                ' nothing.
                If (Object.ReferenceEquals(Me.OwnerField, value) <> True) Then
                    Me.OwnerField = value
                    Me.RaisePropertyChanged("Owner")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteCharts As Boolean
            Get
                Return Me.RnDSuiteChartsField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteChartsField.Equals(value) <> True) Then
                    Me.RnDSuiteChartsField = value
                    Me.RaisePropertyChanged("RnDSuiteCharts")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteEqMgt As Boolean
            Get
                Return Me.RnDSuiteEqMgtField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteEqMgtField.Equals(value) <> True) Then
                    Me.RnDSuiteEqMgtField = value
                    Me.RaisePropertyChanged("RnDSuiteEqMgt")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Setting through this DataMember raises "RnDSuiteExternalNamedUsers". Setting through the
        ''' interface member ExternalNamedUser changes the same field silently.
        ''' </summary>
        <DataMemberAttribute()>
        Public Property RnDSuiteExternalNamedUsers As Integer
            Get
                Return Me.RnDSuiteExternalNamedUsersField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteExternalNamedUsersField.Equals(value) <> True) Then
                    Me.RnDSuiteExternalNamedUsersField = value
                    Me.RaisePropertyChanged("RnDSuiteExternalNamedUsers")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteFoundation As Boolean
            Get
                Return Me.RnDSuiteFoundationField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteFoundationField.Equals(value) <> True) Then
                    Me.RnDSuiteFoundationField = value
                    Me.RaisePropertyChanged("RnDSuiteFoundation")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Integer counts use the same Equals guard as the Booleans. Setting 10 twice raises one
        ''' event; setting 10 then 0 raises two.
        ''' </summary>
        <DataMemberAttribute()>
        Public Property RnDSuiteFwbConcurrentUsers As Integer
            Get
                Return Me.RnDSuiteFwbConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteFwbConcurrentUsersField.Equals(value) <> True) Then
                    Me.RnDSuiteFwbConcurrentUsersField = value
                    Me.RaisePropertyChanged("RnDSuiteFwbConcurrentUsers")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteFwbNamedUsers As Integer
            Get
                Return Me.RnDSuiteFwbNamedUsersField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteFwbNamedUsersField.Equals(value) <> True) Then
                    Me.RnDSuiteFwbNamedUsersField = value
                    Me.RaisePropertyChanged("RnDSuiteFwbNamedUsers")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteGMP As Boolean
            Get
                Return Me.RnDSuiteGMPField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteGMPField.Equals(value) <> True) Then
                    Me.RnDSuiteGMPField = value
                    Me.RaisePropertyChanged("RnDSuiteGMP")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteGSM As Boolean
            Get
                Return Me.RnDSuiteGSMField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteGSMField.Equals(value) <> True) Then
                    Me.RnDSuiteGSMField = value
                    Me.RaisePropertyChanged("RnDSuiteGSM")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteQualityManagement As Boolean
            Get
                Return Me.RnDSuiteQualityManagementField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteQualityManagementField.Equals(value) <> True) Then
                    Me.RnDSuiteQualityManagementField = value
                    Me.RaisePropertyChanged("RnDSuiteQualityManagement")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shares its field with QualityMgtConcurrentClient, which forwards its setter here.
        ''' </summary>
        <DataMemberAttribute()>
        Public Property RnDSuiteQualityMgtConcurrentUsers As Integer
            Get
                Return Me.RnDSuiteQualityMgtConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteQualityMgtConcurrentUsersField.Equals(value) <> True) Then
                    Me.RnDSuiteQualityMgtConcurrentUsersField = value
                    Me.RaisePropertyChanged("RnDSuiteQualityMgtConcurrentUsers")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteQualityMgtNamedUsers As Integer
            Get
                Return Me.RnDSuiteQualityMgtNamedUsersField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteQualityMgtNamedUsersField.Equals(value) <> True) Then
                    Me.RnDSuiteQualityMgtNamedUsersField = value
                    Me.RaisePropertyChanged("RnDSuiteQualityMgtNamedUsers")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteQualityTask As Boolean
            Get
                Return Me.RnDSuiteQualityTaskField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteQualityTaskField.Equals(value) <> True) Then
                    Me.RnDSuiteQualityTaskField = value
                    Me.RaisePropertyChanged("RnDSuiteQualityTask")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteQualityTaskConcurrentUsers As Integer
            Get
                Return Me.RnDSuiteQualityTaskConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteQualityTaskConcurrentUsersField.Equals(value) <> True) Then
                    Me.RnDSuiteQualityTaskConcurrentUsersField = value
                    Me.RaisePropertyChanged("RnDSuiteQualityTaskConcurrentUsers")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteReporting As Boolean
            Get
                Return Me.RnDSuiteReportingField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteReportingField.Equals(value) <> True) Then
                    Me.RnDSuiteReportingField = value
                    Me.RaisePropertyChanged("RnDSuiteReporting")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteReportingConcurrentUsers As Integer
            Get
                Return Me.RnDSuiteReportingConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteReportingConcurrentUsersField.Equals(value) <> True) Then
                    Me.RnDSuiteReportingConcurrentUsersField = value
                    Me.RaisePropertyChanged("RnDSuiteReportingConcurrentUsers")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteSCC As Boolean
            Get
                Return Me.RnDSuiteSCCField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteSCCField.Equals(value) <> True) Then
                    Me.RnDSuiteSCCField = value
                    Me.RaisePropertyChanged("RnDSuiteSCC")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shares its field with SpecificationMgtConcurrentConsumer.
        ''' </summary>
        <DataMemberAttribute()>
        Public Property RnDSuiteSpecMgtConcurrentConsumer As Integer
            Get
                Return Me.RnDSuiteSpecMgtConcurrentConsumerField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteSpecMgtConcurrentConsumerField.Equals(value) <> True) Then
                    Me.RnDSuiteSpecMgtConcurrentConsumerField = value
                    Me.RaisePropertyChanged("RnDSuiteSpecMgtConcurrentConsumer")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteSpecMgtConcurrentUsers As Integer
            Get
                Return Me.RnDSuiteSpecMgtConcurrentUsersField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteSpecMgtConcurrentUsersField.Equals(value) <> True) Then
                    Me.RnDSuiteSpecMgtConcurrentUsersField = value
                    Me.RaisePropertyChanged("RnDSuiteSpecMgtConcurrentUsers")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteSpecMgtNamedConsumer As Integer
            Get
                Return Me.RnDSuiteSpecMgtNamedConsumerField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteSpecMgtNamedConsumerField.Equals(value) <> True) Then
                    Me.RnDSuiteSpecMgtNamedConsumerField = value
                    Me.RaisePropertyChanged("RnDSuiteSpecMgtNamedConsumer")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shares its field with SpecificationMgtNamedUser, whose setter forwards here.
        ''' Notifications from either path carry this property's name.
        ''' </summary>
        <DataMemberAttribute()>
        Public Property RnDSuiteSpecMgtNamedUsers As Integer
            Get
                Return Me.RnDSuiteSpecMgtNamedUsersField
            End Get
            Set(ByVal value As Integer)
                If (Me.RnDSuiteSpecMgtNamedUsersField.Equals(value) <> True) Then
                    Me.RnDSuiteSpecMgtNamedUsersField = value
                    Me.RaisePropertyChanged("RnDSuiteSpecMgtNamedUsers")
                End If
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property RnDSuiteSpecificationManagement As Boolean
            Get
                Return Me.RnDSuiteSpecificationManagementField
            End Get
            Set(ByVal value As Boolean)
                If (Me.RnDSuiteSpecificationManagementField.Equals(value) <> True) Then
                    Me.RnDSuiteSpecificationManagementField = value
                    Me.RaisePropertyChanged("RnDSuiteSpecificationManagement")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Single point for change notifications. Protected so a derived type can raise the event
        ''' for its own members. The name passed is whatever string the caller supplies, so it must
        ''' be kept in step by hand if a property is renamed.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

    ' Note: Generated code may require at least .NET Framework 4.5 or .NET Core/Standard 2.0.
    <Serializable()>
    <DebuggerStepThrough()>
    <GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>
    <DataContractAttribute(Name:="DatabaseLicensesWithUsageDTO", [Namespace]:="http://schemas.datacontract.org/2004/07/RnD.LicenseServer.Interfaces")>
    Public Class DatabaseLicensesWithUsageDTO
        Inherits Object
        Implements IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Like the license record, this extension data is skipped by formatter-based serialization
        ''' and survives only the data contract round trip.
        ''' </summary>
        <NonSerialized()>
        Private extensionDataField As ExtensionDataObject

        <OptionalField()>
        Private DatabaseNameField As String

        <OptionalField()>
        Private InUseField As Boolean

        <OptionalField()>
        Private IsDefaultField As Boolean

        ''' <summary>
        ''' An array field, Nothing until the contract or a caller supplies one; an empty array and
        ''' Nothing are distinct states that consumers must each handle.
        ''' </summary>
        <OptionalField()>
        Private LicensesUsageField() As LicenseWithUsageDTO

        Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Same round-trip role as in the license record: unknown members from the service are kept
        ''' here and written back when this object is reserialized.
        ''' </summary>
        Public Property ExtensionData As Global.System.Runtime.Serialization.ExtensionDataObject Implements Global.System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return CType(Me.extensionDataField, Global.System.Runtime.Serialization.ExtensionDataObject)
            End Get
            Set(ByVal value As Global.System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' Deserialization assigns through this setter, so a received name replaces Nothing and
        ''' raises PropertyChanged once.
        ''' </summary>
        <Global.System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property DatabaseName() As String
            Get
                Return Me.DatabaseNameField
            End Get
            Set(ByVal value As String)
                ' Reference comparison again: an equal name held in a different String instance
                ' counts as a change and notifies listeners.
                If (Object.ReferenceEquals(Me.DatabaseNameField, value) <> True) Then
                    Me.DatabaseNameField = value
                    Me.RaisePropertyChanged("DatabaseName")
                End If
            End Set
        End Property

        <Global.System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property InUse() As Boolean
            Get
                Return Me.InUseField
            End Get
            Set(ByVal value As Boolean)
                ' The Equals guard suppresses notifications when the flag is reassigned its
                ' current value.
                If (Me.InUseField.Equals(value) <> True) Then
                    Me.InUseField = value
                    Me.RaisePropertyChanged("InUse")
                End If
            End Set
        End Property

        <Global.System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property IsDefault() As Boolean
            Get
                Return Me.IsDefaultField
            End Get
            Set(ByVal value As Boolean)
                ' Same guard as InUse; the two flags are set independently, and nothing here keeps
                ' them consistent with each other.
                If (Me.IsDefaultField.Equals(value) <> True) Then
                    Me.IsDefaultField = value
                    Me.RaisePropertyChanged("IsDefault")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the stored array itself, so a caller that replaces elements changes
        ''' this object's state without any PropertyChanged event; only assigning a different array
        ''' instance notifies.
        ''' </summary>
        <Global.System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property LicensesUsage() As LicenseWithUsageDTO()
            Get
                Return Me.LicensesUsageField
            End Get
            Set(ByVal value As LicenseWithUsageDTO())
                ' Assigning the array already held raises nothing, even after its elements were
                ' edited in place; assigning a copy with identical contents raises
                ' "LicensesUsage".
                If (Object.ReferenceEquals(Me.LicensesUsageField, value) <> True) Then
                    Me.LicensesUsageField = value
                    Me.RaisePropertyChanged("LicensesUsage")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as the license record's helper: it builds new event arguments on every call
        ''' and raises the event, doing nothing when there are no subscribers.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
