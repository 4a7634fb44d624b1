Imports System.Linq.Expressions
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace UserManagement

    ''' <summary>
    ''' The session's user - the one the database session was opened for (the session identifier
    ''' RndprSetConnection returns) - and the user administration: reading, creating and saving users
    ''' (RndvUs, whose row shares its ID with the user's contact), their profiles, and the directory
    ''' accounts a user can be created from.
    ''' </summary>
    Public Class User
        Inherits BusinessObject
        Implements IUser

        ''' <summary>
        ''' Helpers built on first use, each with this object's session, and reused while this
        ''' object lives.
        ''' </summary>
        Private mPreferences As UserPreferences
        Private mFAR As UserFAR
        Private mActiveDirectory As ActiveDirectory.ActiveDirectory
        Private mAttributes As UserAttributes
        Private mCompetences As UserCompetences
        Private mContact As Contact
        ''' <summary>
        ''' The session user's row, cached by UserRecord.
        ''' </summary>
        Private mUserRecord As RndvUs
        ''' <summary>
        ''' Never replaced, so every caller shares one dictionary for the life of this object.
        ''' </summary>
        Private ReadOnly mSettings As New Dictionary(Of String, String)

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Mappings"

        ''' <summary>
        ''' An expression rather than a delegate, so EF turns it into a SQL projection.
        ''' RndvSs.DESCRIPTION and SS_STYLE1 come from the status row through a join in the same
        ''' query.
        ''' </summary>
        Private Shared ReadOnly RndvUs_HeaderDto As Expression(Of Func(Of RndvUs, UserHeaderDTO)) =
            Function(aSource As RndvUs) New UserHeaderDTO With {
                .ID = aSource.US,
                .UserName = aSource.USERNAME,
                .EffectiveFrom = aSource.EFFECTIVE_FROM,
                .EffectiveTill = aSource.EFFECTIVE_TILL,
                .IsTemplate = aSource.IS_TEMPLATE,
                .LogHistory = aSource.LOG_HS,
                .NamedUser = aSource.NAMED_USER,
                .External = aSource.EXTERNAL,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .StatusDescription = aSource.RndvSs.DESCRIPTION,
                .StatusStyle1 = aSource.RndvSs.SS_STYLE1,
                .Active = aSource.ACTIVE,
                .AllowModify = aSource.ALLOW_MODIFY
            }

        ''' <summary>
        ''' Maps the same columns as the header mapping. Contact, Attributes, UserProfiles and
        ''' Competences are left unset here; GetFull fills them.
        ''' </summary>
        Private Shared ReadOnly RndvUs_FullDto As Expression(Of Func(Of RndvUs, UserFullDTO)) =
            Function(aSource As RndvUs) New UserFullDTO With {
                .ID = aSource.US,
                .UserName = aSource.USERNAME,
                .EffectiveFrom = aSource.EFFECTIVE_FROM,
                .EffectiveTill = aSource.EFFECTIVE_TILL,
                .IsTemplate = aSource.IS_TEMPLATE,
                .LogHistory = aSource.LOG_HS,
                .NamedUser = aSource.NAMED_USER,
                .External = aSource.EXTERNAL,
                .LifeCycle = aSource.LC,
                .LifecycleVersion = aSource.LC_VERSION,
                .Status = aSource.SS,
                .StatusDescription = aSource.RndvSs.DESCRIPTION,
                .StatusStyle1 = aSource.RndvSs.SS_STYLE1,
                .Active = aSource.ACTIVE,
                .AllowModify = aSource.ALLOW_MODIFY
            }

        ''' <summary>
        ''' Writes the columns a user record takes from the DTO; the key, status and life cycle are
        ''' left to the caller and the status engine.
        ''' </summary>
        Private Shared Sub MapToEntity(ByVal aSource As UserHeaderDTO, ByVal aDestination As RndvUs)
            aDestination.USERNAME = aSource.UserName
            ' SHORT_DESC is overwritten with the user name on every save, and Description reads it
            ' back.
            aDestination.SHORT_DESC = aSource.UserName
            aDestination.EFFECTIVE_FROM = aSource.EffectiveFrom
            aDestination.EFFECTIVE_TILL = aSource.EffectiveTill
            aDestination.IS_TEMPLATE = aSource.IsTemplate
            aDestination.LOG_HS = aSource.LogHistory
            aDestination.NAMED_USER = aSource.NamedUser
            aDestination.EXTERNAL = aSource.External
            aDestination.ACTIVE = aSource.Active
        End Sub

#End Region

#Region "The session's user"

        ''' <summary>Nothing until the database session is set up for a user.</summary>
        Private ReadOnly Property Identifier As SessionIdentifier
            Get
                Return Session.SessionIdentifier
            End Get
        End Property

        ''' <summary>The session user's record, read once.</summary>
        Private ReadOnly Property UserRecord As RndvUs
            Get
                ' Only a found row is cached. When no row matches, each read queries again, and
                ' while Identifier is Nothing no query is made at all.
                If mUserRecord Is Nothing AndAlso Identifier IsNot Nothing Then
                    Dim lUserId As Decimal = Identifier.DatabaseUserId
                    mUserRecord = Session.Context.RndvUs.FirstOrDefault(Function(x) x.US = lUserId)
                End If
                Return mUserRecord
            End Get
        End Property

        ''' <summary>0 while the session is not bound to a user.</summary>
        Public ReadOnly Property UserId As Decimal Implements IUser.UserId
            Get
                ' Read from the session identifier, so this costs no database query.
                Return If(Identifier Is Nothing, 0D, Identifier.DatabaseUserId)
            End Get
        End Property

        ''' <summary>The user name the database session was opened for.</summary>
        Public ReadOnly Property DatabaseUser As String Implements IUser.DatabaseUser
            Get
                Return If(Identifier Is Nothing, String.Empty, Identifier.DatabaseUserName)
            End Get
        End Property

        ''' <summary>The account name of the user's record; the database user name when there is none.</summary>
        Public ReadOnly Property Username As String Implements IUser.Username
            Get
                ' Once the row exists, its USERNAME wins over the name the session was opened
                ' with.
                Return If(UserRecord Is Nothing, DatabaseUser, UserRecord.USERNAME)
            End Get
        End Property

        ''' <summary>
        ''' Read in error messages too, also before the session is bound to a user: the database is
        ''' then not asked and the text is empty.
        ''' </summary>
        Public ReadOnly Property Description As String Implements IUser.Description
            Get
                If Identifier Is Nothing Then Return String.Empty
                ' An empty SHORT_DESC also falls back to the database user name.
                Return If(UserRecord Is Nothing OrElse String.IsNullOrEmpty(UserRecord.SHORT_DESC), DatabaseUser, UserRecord.SHORT_DESC)
            End Get
        End Property

        Public ReadOnly Property FullUserName As String Implements IUser.FullUserName
            Get
                If Identifier Is Nothing Then Return String.Empty
                ' The names come from the session identifier, not from the contact table, so no
                ' query is run.
                Return ContactHeaderDTO.GetFullName(Identifier.DatabaseUserFirstName, Identifier.DatabaseUserMiddleName, Identifier.DatabaseUserLastName)
            End Get
        End Property

        Public ReadOnly Property IsExternal As NullableBool Implements IUser.IsExternal
            Get
                ' A session without a user row counts as not external.
                Return If(UserRecord Is Nothing, NullableBool.False, UserRecord.EXTERNAL)
            End Get
        End Property

        Public ReadOnly Property Preferences As IUserPreferences Implements IUser.Preferences
            Get
                ' Built on first read and kept, so repeated reads return the same instance.
                If mPreferences Is Nothing Then mPreferences = New UserPreferences(Session)
                Return mPreferences
            End Get
        End Property

        Public ReadOnly Property FAR As IUserFAR Implements IUser.FAR
            Get
                If mFAR Is Nothing Then mFAR = New UserFAR(Session)
                Return mFAR
            End Get
        End Property

        ''' <summary>Values kept for the session's user while the session lives.</summary>
        Public ReadOnly Property Settings As Dictionary(Of String, String) Implements IUser.Settings
            Get
                Return mSettings
            End Get
        End Property

        ''' <summary>
        ''' The user who signed the current change electronically; the history writes it as WHO
        ''' and clears it afterwards.
        ''' </summary>
        Public Property ElectronicSignatureUserID As Decimal? Implements IUser.ElectronicSignatureUserID

        ''' <summary>The workspace the user last selected (the "us" preference SelectedWorkspace); Nothing when none is set.</summary>
        Public Function GetSelectedWorkspace() As Decimal? Implements IUser.GetSelectedWorkspace
            ' Reads the "us" preference SelectedWorkspace through the database function.
            Dim lPreference = Session.Context.RndfGetUsPrefList("us", "SelectedWorkspace").FirstOrDefault()
            Dim lWorkspace As Decimal
            ' The value is parsed with the invariant culture, so "12.5" means 12.5 whatever the
            ' client culture. A missing preference or text such as "abc" gives Nothing.
            If lPreference IsNot Nothing AndAlso Decimal.TryParse(lPreference.PREF_VALUE, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, lWorkspace) Then
                Return lWorkspace
            End If
            Return Nothing
        End Function

#End Region

#Region "Helpers"

        ''' <summary>
        ''' These helpers follow the same first-use pattern as Preferences and FAR; each is created
        ''' with this object's session.
        ''' </summary>
        Private ReadOnly Property DirectoryAccounts As ActiveDirectory.ActiveDirectory
            Get
                If mActiveDirectory Is Nothing Then mActiveDirectory = New ActiveDirectory.ActiveDirectory(Session)
                Return mActiveDirectory
            End Get
        End Property

        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then mTimeZone = New Timezone.TimeZone(Session)
                Return mTimeZone
            End Get
        End Property

        Private ReadOnly Property Attributes As UserAttributes
            Get
                If mAttributes Is Nothing Then mAttributes = New UserAttributes(Session)
                Return mAttributes
            End Get
        End Property

        Private ReadOnly Property Competences As UserCompetences
            Get
                If mCompetences Is Nothing Then mCompetences = New UserCompetences(Session)
                Return mCompetences
            End Get
        End Property

        Private ReadOnly Property ContactManager As Contact
            Get
                If mContact Is Nothing Then mContact = New Contact(Session)
                Return mContact
            End Get
        End Property

#End Region

#Region "Profiles and users"

        Public Function GetUserProfiles() As List(Of UserProfileHeaderDTO) Implements IUser.GetUserProfiles
            ' For the session's user. While UserId is 0, the query filters on user 0.
            Return GetUserProfiles(UserId).ToList()
        End Function

        ''' <summary>The profile versions the user is linked to.</summary>
        Public Function GetUserProfiles(ByVal aUserId As Decimal) As IQueryable(Of UserProfileHeaderDTO) Implements IUser.GetUserProfiles
            ' The join matches both UP and VERSION, so only the linked profile version is
            ' returned, not every version of the profile. The query stays deferred until the
            ' caller enumerates it.
            Return (From lUpUs In Session.Context.RndvUpUs
                    Join lUp In Session.Context.RndvUp On lUpUs.UP Equals lUp.UP And lUpUs.VERSION Equals lUp.VERSION
                    Where lUpUs.US = aUserId
                    Select lUp).Select(CustomMapper.RndvUp_Dto)
        End Function

        ''' <summary>
        ''' Every active profile version with its number of users (MaxNumber), and every active user
        ''' with the names of its contact; the choices an approval can name.
        ''' </summary>
        Public Function GetUserProfilesAndUsers() As UserProfilesAndUsersInfo Implements IUser.GetUserProfilesAndUsers
            ' ACTIVE_STR is compared as the text "1". The Count becomes a correlated subquery
            ' inside the same SQL statement.
            Dim lProfiles = (From lUp In Session.Context.RndvUp
                             Where lUp.ACTIVE_STR = "1"
                             Select New UserProfileInfo With {
                                 .ID = lUp.UP,
                                 .Version = lUp.VERSION,
                                 .Description = lUp.DESCRIPTION,
                                 .MaxNumber = Session.Context.RndvUpUs.Count(Function(x) x.UP = lUp.UP AndAlso x.VERSION = lUp.VERSION)
                             }).ToList()

            ' The contact columns are reached through the RndvContact navigation, all in one
            ' query.
            Dim lUsers = (From lUs In Session.Context.RndvUs
                          Where lUs.ACTIVE_STR = "1"
                          Select New UserInfo With {
                              .ID = lUs.US,
                              .UserName = lUs.USERNAME,
                              .Title = lUs.RndvContact.TITLE,
                              .FirstName = lUs.RndvContact.FIRST_NAME,
                              .MiddleName = lUs.RndvContact.MIDDLE_NAME,
                              .LastName = lUs.RndvContact.LAST_NAME,
                              .Email = lUs.RndvContact.PRIMARY_EMAIL
                          }).ToList()

            Return New UserProfilesAndUsersInfo With {.UserProfiles = lProfiles, .Users = lUsers}
        End Function

        Public Function GetUsers() As IQueryable(Of UserHeaderDTO) Implements IUser.GetUsers
            ' Deferred, so the caller's filters and paging run in SQL.
            Return Session.Context.RndvUs.Select(RndvUs_HeaderDto)
        End Function

        ''' <summary>The users of a profile version, each with its sequence in the profile.</summary>
        Public Function GetUsers(ByVal aUserProfile As Decimal, ByVal aUserProfileVersion As Decimal) As IEnumerable(Of UserFullDTO) Implements IUser.GetUsers
            ' The links are read first, then one query is run per link to get its user. A link
            ' whose user row is missing is left out of the result.
            Dim lLinks = Session.Context.RndvUpUs.Where(Function(x) x.UP = aUserProfile AndAlso x.VERSION = aUserProfileVersion).ToList()
            Dim lResult As New List(Of UserFullDTO)
            For Each lLink In lLinks
                Dim lLinkedUser As Decimal = lLink.US
                Dim lUser = Session.Context.RndvUs.Where(Function(x) x.US = lLinkedUser).Select(RndvUs_FullDto).FirstOrDefault()
                If lUser IsNot Nothing Then
                    ' Sequence is the link's SEQ, not a column of the user.
                    lUser.Sequence = lLink.SEQ
                    lResult.Add(lUser)
                End If
            Next
            Return lResult
        End Function

        ''' <summary>Every user, each with its contact when it has one.</summary>
        Public Function GetUsersWithContactInformation() As IQueryable(Of UserFullDTO) Implements IUser.GetUsersWithContactInformation
            ' All users are loaded first. Their contacts are then fetched in one query, using the
            ' rule that a user's contact has the user's ID.
            Dim lUsers = Session.Context.RndvUs.Select(RndvUs_FullDto).ToList()
            Dim lContactIds = lUsers.Select(Function(x) x.ID).ToList()
            Dim lContacts = Session.Context.RndvContact.Where(Function(x) lContactIds.Contains(x.CONTACT)).ToDictionary(Function(x) x.CONTACT)
            For Each lUser In lUsers
                Dim lContact As RndvContact = Nothing
                If lContacts.TryGetValue(lUser.ID, lContact) Then
                    lUser.Contact = CustomMapper.Map(lContact, New ContactFullDTO)
                End If
            Next
            ' Wraps the in-memory list, so any further query the caller adds runs in memory, not
            ' in SQL.
            Return lUsers.AsQueryable()
        End Function

#End Region

#Region "Directory accounts"

        ''' <summary>
        ''' These four members only hand the call to the ActiveDirectory helper.
        ''' </summary>
        Public Function GetAllDomainsFromCurrentForest() As IQueryable(Of String) Implements IUser.GetAllDomainsFromCurrentForest
            Return DirectoryAccounts.GetAllDomainsFromCurrentForest()
        End Function

        Public Function GetAllUsersFromDomain(ByVal aDomainName As String, ByVal aFilter As String, ByVal aSkip As Integer, ByVal aTake As Integer) As IQueryable(Of ContactFullDTO) Implements IUser.GetAllUsersFromDomain
            Return DirectoryAccounts.GetAllUsersFromDomain(aDomainName, aFilter, aSkip, aTake)
        End Function

        Public Function GetActiveDirectoryUserDetails(ByVal aDomainName As String, ByVal aAccountName As String) As ContactFullDTO Implements IUser.GetActiveDirectoryUserDetails
            Return DirectoryAccounts.GetActiveDirectoryUserDetails(aDomainName, aAccountName)
        End Function

        Public Function GetAllUsersLocalMachine() As IQueryable(Of ContactFullDTO) Implements IUser.GetAllUsersLocalMachine
            Return DirectoryAccounts.GetAllUsersFromLocalMachine()
        End Function

#End Region

#Region "Reading and saving users"

        ''' <summary>
        ''' An unsaved user with a new ID from the RndvUs sequence, active and not external; nothing
        ''' is added to the context.
        ''' </summary>
        Public Function CreateNewUser() As UserFullDTO Implements IUser.CreateNewUser
            ' The sequence value is drawn now, so it is used up even if the user is never
            ' submitted. The lists start empty rather than Nothing.
            Return New UserFullDTO With {
                .ID = SequenceGenerator.GetSequence(Of RndvUs)(),
                .Active = NullableBool.True,
                .IsTemplate = NullableBool.False,
                .NamedUser = NullableBool.False,
                .External = NullableBool.False,
                .EffectiveFrom = TimeZone.ClientTimeZoneNow(),
                .Attributes = New List(Of AttributeDTO),
                .UserProfiles = New List(Of UserProfileHeaderDTO),
                .Competences = New List(Of CompetenceHeaderDTO)
            }
        End Function

        ''' <summary>The user's columns only; a missing user raises UserNotFound.</summary>
        Public Function GetHeader(ByVal id As Decimal) As UserFullDTO Implements IUser.GetHeader
            Dim lUser As UserFullDTO = Session.Context.RndvUs.Where(Function(x) x.US = id).Select(RndvUs_FullDto).FirstOrDefault()
            If lUser Is Nothing Then
                ' The translated text is expected to contain a {0} placeholder for the id.
                Throw New BusinessException(String.Format(GetTranslatedException("UserNotFound"), id))
            End If
            Return lUser
        End Function

        ''' <summary>The user with its contact, attributes, profiles and competences.</summary>
        Public Function GetFull(ByVal id As Decimal) As UserFullDTO Implements IUser.GetFull
            ' GetHeader throws first when the user does not exist, so the steps below only run for
            ' an existing user.
            Dim lUser As UserFullDTO = GetHeader(id)
            ' ContactManager.GetFull is only asked for an ID that has a contact row.
            If Session.Context.RndvContact.Any(Function(x) x.CONTACT = id) Then
                lUser.Contact = ContactManager.GetFull(id)
            End If
            lUser.Attributes = Attributes.GetAttributes(id).ToList()
            lUser.UserProfiles = GetUserProfiles(id).ToList()
            lUser.Competences = Competences.GetHeaders(id).ToList()
            Return lUser
        End Function

        ''' <summary>
        ''' Inserts the user when no record has its ID, else writes the changed columns; then its
        ''' contact (sharing the user's ID, its account name being the user name), attributes and
        ''' competences.
        ''' </summary>
        Public Sub SubmitUser(ByVal aNewUser As UserFullDTO, ByVal aOldUser As UserFullDTO) Implements IUser.SubmitUser
            ' A missing old state counts as an empty DTO, so the checks below see every new value
            ' as a change.
            If aOldUser Is Nothing Then aOldUser = New UserFullDTO
            Dim lUserId As Decimal = aNewUser.ID
            Dim lUser As RndvUs = Session.Context.RndvUs.FirstOrDefault(Function(x) x.US = lUserId)

            ' The insert path is the only one that writes LC, LC_VERSION and SS; updates keep the
            ' stored status and life cycle.
            If lUser Is Nothing Then
                lUser = New RndvUs With {.US = aNewUser.ID}
                MapToEntity(aNewUser, lUser)
                lUser.LC = aNewUser.LifeCycle
                lUser.LC_VERSION = aNewUser.LifecycleVersion
                lUser.SS = aNewUser.Status
                lUser.WHAT = What.UserHasBeenAdded.GetDescription()
                Session.Context.RndvUs.AddFast(Session.Context, lUser)
            ElseIf CompareObjectsUtils.GetObjectComparer(GetType(UserHeaderDTO)).Compare(CType(aNewUser, UserHeaderDTO), CType(aOldUser, UserHeaderDTO)).Differences.Any Then
                MapToEntity(aNewUser, lUser)
                lUser.WHAT = What.UserHasBeenUpdated.GetDescription()
            End If

            If aNewUser.Contact IsNot Nothing Then
                ' The contact always takes the user's ID and user name, whatever the DTO carried.
                aNewUser.Contact.ID = aNewUser.ID
                aNewUser.Contact.AccountName = aNewUser.UserName
                ' The old contact is passed only when a contact row exists. Otherwise Nothing is
                ' passed, even if aOldUser had a contact.
                Dim lOldContact = If(Session.Context.RndvContact.Any(Function(x) x.CONTACT = lUserId), aOldUser.Contact, Nothing)
                ContactManager.SubmitUserContact(aNewUser.Contact, lOldContact)
            End If

            ' Runs only when CheckAndSetNestedProperty returns True and at least one side has a
            ' list; a missing side is passed as an empty list.
            If CheckAndSetNestedProperty(aNewUser.Attributes, aOldUser.Attributes) AndAlso
               (aNewUser.Attributes IsNot Nothing OrElse aOldUser.Attributes IsNot Nothing) Then
                Attributes.Update(If(aNewUser.Attributes, New List(Of AttributeDTO)).ToList(),
                                  If(aOldUser.Attributes, New List(Of AttributeDTO)).ToList(), lUser)
            End If

            ' Unlike attributes, competences are passed on whenever either side has a list, with a
            ' missing side given as an empty list.
            If aNewUser.Competences IsNot Nothing OrElse aOldUser.Competences IsNot Nothing Then
                Competences.UpdateCompetencesOfUser(If(aNewUser.Competences, New List(Of CompetenceHeaderDTO)).ToList(),
                                                    If(aOldUser.Competences, New List(Of CompetenceHeaderDTO)).ToList(), aNewUser.ID)
            End If
        End Sub

        ''' <summary>
        ''' Keeps the user record of an application-user contact in step with it: a contact marked as
        ''' application user with an account name gets a user of the same ID (created active, or
        ''' renamed and reactivated); a contact no longer marked deactivates its user.
        ''' </summary>
        Friend Sub SubmitContactUser(ByVal aContact As ContactFullDTO)
            Dim lUserId As Decimal = aContact.ID
            Dim lUser As RndvUs = Session.Context.RndvUs.FirstOrDefault(Function(x) x.US = lUserId)
            ' Both conditions are needed. Example: ApplicationUser True with AccountName "" counts
            ' as not an application user, so an existing user row is deactivated.
            Dim lIsApplicationUser As Boolean = aContact.ApplicationUser = NullableBool.True AndAlso Not String.IsNullOrEmpty(aContact.AccountName)

            If lUser Is Nothing Then
                ' A contact that has no user row and is not an application user leaves the table
                ' unchanged.
                If Not lIsApplicationUser Then Return
                lUser = New RndvUs With {
                    .US = lUserId,
                    .USERNAME = aContact.AccountName,
                    .SHORT_DESC = aContact.AccountName,
                    .EFFECTIVE_FROM = TimeZone.ClientTimeZoneNow(),
                    .ACTIVE = NullableBool.True,
                    .IS_TEMPLATE = NullableBool.False,
                    .NAMED_USER = NullableBool.False,
                    .EXTERNAL = NullableBool.False,
                    .LOG_HS = aContact.LogHistory,
                    .WHAT = What.UserHasBeenAdded.GetDescription()
                }
                Session.Context.RndvUs.AddFast(Session.Context, lUser)
            ElseIf lIsApplicationUser Then
                ' The account name replaces both USERNAME and SHORT_DESC, and the user is made
                ' active again.
                lUser.USERNAME = aContact.AccountName
                lUser.SHORT_DESC = aContact.AccountName
                lUser.ACTIVE = NullableBool.True
                lUser.WHAT = What.UserHasBeenUpdated.GetDescription()
            Else
                ' The user row is kept and only marked inactive; it is never removed here.
                lUser.ACTIVE = NullableBool.False
                lUser.WHAT = What.UserHasBeenUpdated.GetDescription()
            End If
        End Sub

#End Region

    End Class
End Namespace
