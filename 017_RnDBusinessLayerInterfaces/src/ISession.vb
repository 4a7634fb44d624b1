' Carries the session context for business calls: client session, user and contact, profiles,
' language, culture and time zone. It also holds connection and transaction ids, a specification
' cache and SaveChanges with a reason. ISessionConfiguration holds the switches for modify and
' access-right checks and retry settings, and ITaskDetails names the current task.
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.TimeZone
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications

Public Interface ISession

    ReadOnly Property ClientSessionId() As ClientSessionIdentifier
    ReadOnly Property User() As IUser
    ReadOnly Property Configuration() As ISessionConfiguration
    ReadOnly Property ConnectionName() As String
    ReadOnly Property TransactionId() As Long
    ReadOnly Property UserProfiles() As List(Of Decimal)
    ReadOnly Property Task As ITaskDetails
    ReadOnly Property BrowserGuid() As Guid
    ReadOnly Property UserAppLanguagePref() As String
    ReadOnly Property UserApplicationCulture As String
    ReadOnly Property UserContact As ContactHeaderDTO
    ReadOnly Property IsNestedSession As Boolean
    ReadOnly Property IsEventManagerSession As Boolean
    ReadOnly Property SpecificationCache() As ISpecificationCache

    ''' <summary>
    ''' User time zone with which users accesses the system.
    ''' </summary>
    Property TimeZoneId() As TimeZoneId

    ReadOnly Property AlignLabelToLeftInstallDateForMeAndIp() As DateTimeOffset

    ''' <summary>
    ''' The reason string is required; the two optional flags are both False by default and skip
    ''' multi-language and access-right handling for this save.
    ''' </summary>
    Sub SaveChanges(aReason As String, Optional aSkipMultiLanguage As Boolean = False, Optional aSkipAccessRights As Boolean = False)

    ''' <summary>
    ''' Returns a Long, the same type as TransactionId.
    ''' </summary>
    Function GetNewUnderlyingTransactionId() As Long

End Interface

Public Interface ISessionConfiguration
    Property IsAllowModifyCheckDisabled As Boolean
    Property IsAccessRightCheckDisabled As Boolean
    Property RetriesWhenInTransition As Decimal
    Property IntervalWhenInTransition As Integer
End Interface

Public Interface ITaskDetails
    Property Task As String
    Property TaskType As String
End Interface
