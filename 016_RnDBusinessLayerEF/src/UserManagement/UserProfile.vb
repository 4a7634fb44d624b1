' Reads, creates and saves user profiles, which are versioned RndvUp rows keyed by UP and VERSION,
' and turns them into header or full DTOs. GetHeader decides which version to read, and GetFull
' builds on it by filling in attributes, users, tasks and functional access rights from helper
' objects. CreateUserProfile prepares an unsaved version-1 DTO from default rows.
' SubmitUserProfile compares a new DTO with the old one, inserts or updates the profile row
' through InsertUserProfile or UpdateUserProfile, and then passes each child collection to its
' helper. The helpers are created lazily and share this object's Session, so all reads and writes
' go through the same context.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports logging = LorriVio.Logger

Namespace UserManagement
  ''' <inheritdoc cref="IUserProfile"/>
  Friend Class UserProfile
    Inherits BusinessLayer.EF.Base.BusinessObject
    Implements IUserProfile

    ''' <summary>
    ''' Written to only by GetInitialUserProfiles, when the custom function fails.
    ''' </summary>
    Private Shared ReadOnly Log As logging.ILog = Logging.LogManager.GetLogger(GetType(UserProfile))

    Public Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
      MyBase.New(aSession)
    End Sub


#Region "Interface implementation"
    ''' <inheritdoc cref="IUserProfile.GetAllUserProfiles()"/>
    Friend Function GetAllUserProfiles() As IQueryable(Of BusinessLayer.Interfaces.Model.UserProfileHeaderDTO) Implements IUserProfile.GetAllUserProfiles
      ' Returns every version of every profile, active or not, sorted by ID. The OData overload
      ' below sorts by Description instead.
      Return (From lRndvUp In Session.Context.RndvUp).Select(CustomMapper.RndvUp_Dto).OrderBy(Function(aX) aX.ID)
    End Function

    ''' <inheritdoc cref="IUserProfile.GetAllUserProfiles(System.Web.Http.OData.Query.ODataQueryOptions(Of BusinessLayer.Interfaces.Model.UserProfileHeaderDTO))"/>
    Friend Function GetAllUserProfiles(aOqo As System.Web.Http.OData.Query.ODataQueryOptions(Of BusinessLayer.Interfaces.Model.UserProfileHeaderDTO)) As IQueryable(Of BusinessLayer.Interfaces.Model.UserProfileHeaderDTO) Implements IUserProfile.GetAllUserProfiles
      ' The query is built before the options are applied, so the OData filter, ordering and
      ' paging all run on the mapped DTOs.
      Dim lBaseQuery As IQueryable(Of BusinessLayer.Interfaces.Model.UserProfileHeaderDTO) = Session.Context.RndvUp.Select(CustomMapper.RndvUp_Dto).OrderBy(Function(aD) aD.Description)

      If aOqo Is Nothing Then
        Return lBaseQuery
      End If

      ' The query options are applied on top of the Description ordering, and the results are not
      ' tracked by the context.
      Return aOqo.ApplyTo(lBaseQuery).AsNoTracking.AsQueryable()
    End Function

    ''' <inheritdoc cref="IUserProfile.GetFull(Decimal, Nullable(Of Decimal))"/>
    Friend Function GetFull(aUserProfile As Decimal, aVersion As Decimal?) As BusinessLayer.Interfaces.Model.UserProfileFullDTO Implements IUserProfile.GetFull
      ' The header resolves the version when aVersion is Nothing. The child lookups below use
      ' lReturnValue.Version rather than aVersion, so they read the same resolved version.
      Dim lReturnValue As BusinessLayer.Interfaces.Model.UserProfileFullDTO = GetHeader(aUserProfile, aVersion)
      ' A missing profile or version returns Nothing without touching any child helper.
      If lReturnValue IsNot Nothing Then
        lReturnValue.Attributes = Attributes.GetAttributes(aUserProfile, lReturnValue.Version)
        lReturnValue.Users = User.GetUsers(aUserProfile, lReturnValue.Version).OrderBy(Function(x) x.Sequence)
        lReturnValue.Tasks = Tasks.GetHeaders(aUserProfile, lReturnValue.Version)
        lReturnValue.Fars = UserProfileFunctionalAccessRights.GetFunctionalAccessRights(aUserProfile, lReturnValue.Version)
      End If
      Return lReturnValue
    End Function

    ''' <inheritdoc cref="IUserProfile.GetHeader(Decimal, Nullable(Of Decimal))"/>
    Public Function GetHeader(aUserProfile As Decimal, aVersion As Decimal?) As BusinessLayer.Interfaces.Model.UserProfileFullDTO Implements IUserProfile.GetHeader
      Dim lUpVersion As Decimal
      Dim lReturnValue As New BusinessLayer.Interfaces.Model.UserProfileFullDTO

      ' Without a version, the active row is used. SingleOrDefault expects at most one active row
      ' per UP. For example, UP 5 with active version 3 reads the row (5, 3).
      If Not aVersion.HasValue Then
        Dim lUp As Global.RnD.Model.EF.RndvUp = (From lUp1 In Session.Context.RndvUp Where lUp1.UP = aUserProfile AndAlso lUp1.ACTIVE = NullableBool.True).SingleOrDefault
        If lUp Is Nothing Then
          Return Nothing
        End If
        lUpVersion = lUp.VERSION
      Else
        lUpVersion = aVersion.Value
      End If

      ' With an explicit version, the row is read whether or not it is active.
      Dim lUpRow As Global.RnD.Model.EF.RndvUp = (From lUp1 In Session.Context.RndvUp Where lUp1.UP = aUserProfile AndAlso lUp1.VERSION = lUpVersion).FirstOrDefault()
      If lUpRow Is Nothing Then
        Return Nothing
      End If
      CustomMapper.Map(lUpRow, lReturnValue)
      Return lReturnValue
    End Function

    Friend Function CreateUserProfile() As BusinessLayer.Interfaces.Model.UserProfileFullDTO Implements IUserProfile.CreateUserProfile
      Dim lReturnValue As New BusinessLayer.Interfaces.Model.UserProfileFullDTO
      Dim lNewRndvUP As New Global.RnD.Model.EF.RndvUp
      ' These default rows must exist, because their fields are read below without a null check.
      ' The lifecycle row is the active version of the object's default lifecycle.
      Dim lDefObject As Global.RnD.Model.EF.RndvObjects = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = 23).FirstOrDefault
      Dim lDefFlags = (From lFlags In Session.Context.RndvSs Where lFlags.SS = 1000006D).FirstOrDefault
      Dim lDefLc As Global.RnD.Model.EF.RndvLc = (From lLifeCycle In Session.Context.RndvLc Where lLifeCycle.LC = lDefObject.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).FirstOrDefault

      ' Only the DTO is filled here. The new row is never added to the context, so nothing is
      ' saved until SubmitUserProfile inserts it.
      lNewRndvUP.UP = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvUp)()

      ' Merge default values stored on the table, with default values stored on this object
      lNewRndvUP.VERSION = 1
      lNewRndvUP.ACTIVE = lDefFlags.ACTIVE
      lNewRndvUP.ALLOW_MODIFY = lDefFlags.ALLOW_MODIFY
      lNewRndvUP.LC = lDefObject.DEF_LC
      lNewRndvUP.LC_VERSION = lDefLc.VERSION
      lNewRndvUP.LOG_HS = lDefObject.LOG_HS
      lNewRndvUP.SS = lDefFlags.SS
      lNewRndvUP.EFFECTIVE_FROM = TimeZone.ClientTimeZoneNow
      CustomMapper.Map(lNewRndvUP, lReturnValue)
      ' An empty list is set so that callers can add attributes without a null check.
      lReturnValue.Attributes = New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)
      Return lReturnValue
    End Function

    Friend Sub SubmitUserProfile(aNewUserProfile As BusinessLayer.Interfaces.Model.UserProfileFullDTO, aOldUserProfile As BusinessLayer.Interfaces.Model.UserProfileFullDTO) Implements IUserProfile.SubmitUserProfile
      Dim lIsnewVersion As Boolean = False

      ' Version 1 with ID 0 marks a profile that has never been saved. It gets its ID here, and
      ' lIsnewVersion tells the child helpers below that there is no previous state to compare
      ' against.
      If aNewUserProfile.Version = 1 AndAlso aNewUserProfile.ID = 0 Then
        'Generating new ID here
        aNewUserProfile.ID = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvUp)
        lIsnewVersion = True
      End If

      ' The profile row is only written when the comparer finds a difference. aOldUserProfile must
      ' not be Nothing, because it is read here and again below.
      If CompareObjectsUtils.GetObjectComparer.Compare(aNewUserProfile, aOldUserProfile).Differences.Any Then
        Dim lUserProfile As Global.RnD.Model.EF.RndvUp = Session.Context.RndvUp.FindFast(Session.Context, aNewUserProfile.ID, aNewUserProfile.Version)
        If lUserProfile Is Nothing Then
          ' With no row for this ID and version, the same ID means the row is inserted as Created
          ' without a previous version. A different ID means it is inserted as Changed, with the
          ' old profile as the previous version for the audit description.
          If aNewUserProfile.ID = aOldUserProfile.ID Then
            InsertUserProfile(aNewUserProfile)
          Else 'Is new version and changes exist - propagating yes/no attribute status to new version
            InsertUserProfile(aNewUserProfile, What.Changed.ToString(), aOldUserProfile)
          End If
        Else 'Updating existing user profile. Should not be able to update a date effective
          UpdateUserProfile(aNewUserProfile, aOldUserProfile, lUserProfile)
        End If
      End If

      ' Looked up again, because when nothing differed the block above never fetched the row.
      Dim lRndvUpInstance As Global.RnD.Model.EF.RndvUp = Session.Context.RndvUp.FindFast(Session.Context, aNewUserProfile.ID, aNewUserProfile.Version)
      ' Missing lists become empty lists. For a new profile the old attributes are replaced by an
      ' empty list, so every submitted attribute counts as new. The child helpers run even when
      ' the header itself did not change.
      Attributes.Update((If(aNewUserProfile.Attributes IsNot Nothing, aNewUserProfile.Attributes.ToList, New List(Of BusinessLayer.Interfaces.Model.AttributeDTO))), If((aOldUserProfile.Attributes IsNot Nothing) AndAlso (Not lIsnewVersion), aOldUserProfile.Attributes.ToList, New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)), lRndvUpInstance)
      Tasks.Update(If(aNewUserProfile.Tasks IsNot Nothing, aNewUserProfile.Tasks.ToList, New List(Of BusinessLayer.Interfaces.Model.TaskDefinitionHeaderDTO)), If(aOldUserProfile.Tasks IsNot Nothing, aOldUserProfile.Tasks.ToList, New List(Of BusinessLayer.Interfaces.Model.TaskDefinitionHeaderDTO)), aNewUserProfile.ID, aNewUserProfile.Version, aOldUserProfile.ID, aOldUserProfile.Version, lIsnewVersion)
      UserProfileFunctionalAccessRights.Save(If(aNewUserProfile.Fars IsNot Nothing, aNewUserProfile.Fars.ToList, New List(Of BusinessLayer.Interfaces.Model.FunctionalAccessRightDTO)), If(aOldUserProfile.Fars IsNot Nothing, aOldUserProfile.Fars.ToList, New List(Of BusinessLayer.Interfaces.Model.FunctionalAccessRightDTO)), aNewUserProfile, lIsnewVersion)
      UserProfileUser.Save(If(aNewUserProfile.Users IsNot Nothing, aNewUserProfile.Users.ToList, New List(Of BusinessLayer.Interfaces.Model.UserFullDTO)), If(aOldUserProfile.Users IsNot Nothing, aOldUserProfile.Users.ToList, New List(Of BusinessLayer.Interfaces.Model.UserFullDTO)), aNewUserProfile)

    End Sub

    ''' <summary>Get all Users referenced in the given user profile Id on the requested version.
    ''' </summary>
    ''' <param name="aId">Id of the user profile</param>
    ''' <param name="aVersion">Version of the user profile</param>
    ''' <returns>The referenced users</returns>
    Friend Function GetUsers(aId As Decimal, aVersion As Decimal) As IQueryable(Of BusinessLayer.Interfaces.Model.UserFullDTO) Implements IUserProfile.GetUsers
      ' ToList runs the link-table query first, so User.GetFull runs in memory, once for each
      ' linked user. The result is an in-memory query, not a database one.
      Return (From lUp In Session.Context.RndvUpUs Where lUp.UP = aId AndAlso lUp.VERSION = aVersion).ToList.Select(Function(lRndvUpUs) User.GetFull(lRndvUpUs.US)).ToList.AsQueryable
    End Function

#End Region

    Public Function GetFilteredUsers(aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of BusinessLayer.Interfaces.Model.UserProfileHeaderDTO) Implements IUserProfile.GetFilteredUsers
      ' A null or empty filter becomes "", which every description contains, so only paging limits
      ' the result. Lowercasing both sides makes the match case-insensitive.
      Dim lFilter As String = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower()
      ' Only active rows are returned, ordered by description and then version, before Skip and
      ' Take. For example, filter "Lab" with skip 10 and take 5 returns the 11th to 15th matching
      ' profiles.
      Return (From x In Session.Context.RndvUp Where x.ACTIVE = NullableBool.True Order By x.DESCRIPTION, x.VERSION).Select(CustomMapper.RndvUp_Dto).Where(Function(x) x.Description.ToLower.Contains(lFilter)).Skip(aSkip).Take(aTake)
    End Function

    ''' <summary>
    ''' Each helper property below follows the same pattern: it is built on first use from this
    ''' object's Session and then reused for the object's lifetime.
    ''' </summary>
    Private ReadOnly Property User() As User
      Get
        If mUser Is Nothing Then
          mUser = New User(Session)
        End If
        Return mUser
      End Get
    End Property
    Private mUser As User

    Private ReadOnly Property TimeZone() As Timezone.TimeZone
      Get
        If mTimeZone Is Nothing Then
          mTimeZone = New Timezone.TimeZone(Session)
        End If
        Return mTimeZone
      End Get
    End Property
    Private mTimeZone As Timezone.TimeZone

    Private ReadOnly Property Attributes() As UserProfileAttributes
      Get
        If mUserProfileAttributes Is Nothing Then
          mUserProfileAttributes = New UserProfileAttributes(Session)
        End If
        Return mUserProfileAttributes
      End Get
    End Property
    Private mUserProfileAttributes As UserProfileAttributes

    Private ReadOnly Property UserProfileUser() As UserProfileUser
      Get
        If mUserProfileUser Is Nothing Then
          mUserProfileUser = New UserProfileUser(Session)
        End If
        Return mUserProfileUser
      End Get
    End Property
    Private mUserProfileUser As UserProfileUser

    Private ReadOnly Property UserProfileFunctionalAccessRights() As UserProfileFunctionalAccessRights
      Get
        If mUserProfileFunctionalAccessRights Is Nothing Then
          mUserProfileFunctionalAccessRights = New UserProfileFunctionalAccessRights(Session)
        End If
        Return mUserProfileFunctionalAccessRights
      End Get
    End Property
    Private mUserProfileFunctionalAccessRights As UserProfileFunctionalAccessRights

    Private ReadOnly Property Tasks() As UserProfileTaskDefinitions
      Get
        If mUserProfileTaskDefinitions Is Nothing Then
          mUserProfileTaskDefinitions = New UserProfileTaskDefinitions(Session)
        End If
        Return mUserProfileTaskDefinitions
      End Get
    End Property
    Private mUserProfileTaskDefinitions As UserProfileTaskDefinitions

    Private ReadOnly Property SpecMgtFAR As BusinessLayer.Interfaces.Model.FunctionalAccessRightDTO
      Get
        If mSpecMgtFAR Is Nothing Then
          mSpecMgtFAR = New BusinessLayer.Interfaces.Model.FunctionalAccessRightDTO With {.Application = RnD.Common.Enums.FunctionalAccessRights.APPLIC.Specification.ToString, .Feature = RnD.Common.Enums.FunctionalAccessRights.FEATURE.SPECMGT.ToString}
        End If
        Return mSpecMgtFAR
      End Get
    End Property
    Private mSpecMgtFAR As BusinessLayer.Interfaces.Model.FunctionalAccessRightDTO

    ''' <summary>
    ''' Retrieve the initial/predefined user profiles.
    ''' </summary>
    ''' <returns>The initial user profiles</returns>
    Friend Function GetInitialUserProfiles() As IEnumerable(Of BusinessLayer.Interfaces.Model.UserProfileHeaderDTO)
      Dim lReturnValue As IEnumerable(Of BusinessLayer.Interfaces.Model.UserProfileHeaderDTO)
      ' The custom function is looked up by method name. When none is registered, an empty list is
      ' returned.
      Dim lCustomFunction As CustomFunctionTypes.IInitialUserProfileFunction = CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.IInitialUserProfileFunction)(NameOf(CustomFunctionTypes.IInitialUserProfileFunction.GetInitialUserProfiles))
      If lCustomFunction IsNot Nothing Then
        Dim lInitialUserProfiles As List(Of Global.RnD.Model.IUserProfile) = Nothing
        Try
          ' The call is timed through CustomCodeStopwatchScope, which is disposed even when the
          ' call throws.
          Using lCustomCodeStopwatchScope As New CustomCodeStopwatchScope(Session, lCustomFunction)
            lInitialUserProfiles = lCustomFunction.GetInitialUserProfiles()
          End Using
        Catch ex As Exception
          Dim lMessage As String = String.Format("Custom function invocation '{0}' of type '{1}' failed!" _
                                               , NameOf(lCustomFunction.GetInitialUserProfiles) _
                                               , GetType(CustomFunctionTypes.IInitialUserProfileFunction).Name)
          ' The original exception is only logged. Callers receive a BusinessException that
          ' carries just the translated message.
          Log.Error(lMessage, ex)
          Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException(NameOf(ErrorMessages.CustomFunctionFailed)))
        End Try
        ' Select is deferred, so each profile is converted to a header DTO by the customization
        ' factory only when the result is enumerated.
        lReturnValue = lInitialUserProfiles.Select(Function(x) Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of BusinessLayer.Interfaces.Model.UserProfileHeaderDTO)(x))
      Else
        lReturnValue = New List(Of BusinessLayer.Interfaces.Model.UserProfileFullDTO)()
      End If
      Return lReturnValue
    End Function

    Private Sub InsertUserProfile(aNewUserProfile As BusinessLayer.Interfaces.Model.UserProfileFullDTO, Optional aWhat As String = "", Optional aOldUserProfile As BusinessLayer.Interfaces.Model.UserProfileFullDTO = Nothing)
      ' An ID of 0 is rejected, because a profile row must not be added without an ID.
      If aNewUserProfile.ID = 0 Then Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException(NameOf(ErrorMessages.InvalidUserProfileID)))
      Dim lPreviousVersion As New Global.RnD.Model.EF.RndvUp
      Dim lNewVersion As New Global.RnD.Model.EF.RndvUp
      ' The cast to the header type means only header fields are mapped onto the new row. Child
      ' collections are saved separately by SubmitUserProfile.
      CustomMapper.Map(CType(aNewUserProfile, BusinessLayer.Interfaces.Model.UserProfileHeaderDTO), lNewVersion)
      ' Whatever lifecycle version the DTO carried is replaced by the lifecycle's currently active
      ' version.
      Dim lActiveLcVersion As Decimal = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(lNewVersion.LC, -1D)
      lNewVersion.LC_VERSION = lActiveLcVersion
      If aOldUserProfile Is Nothing Then
        lNewVersion.WHAT = What.Created.ToString
        lNewVersion.SetAuditWhatDescription(aWhat, Session)
      Else
        ' The old profile is mapped into a detached row, so the audit description can compare the
        ' two versions.
        CustomMapper.Map(CType(aOldUserProfile, BusinessLayer.Interfaces.Model.UserProfileHeaderDTO), lPreviousVersion)
        lNewVersion.WHAT = What.Changed.ToString
        lNewVersion.SetAuditWhatDescription(aWhat, Session, lPreviousVersion)
      End If
      ' The row is only added to the context. Nothing here commits it.
      Session.Context.RndvUp.AddFast(Session.Context, lNewVersion)
    End Sub

    Private Sub UpdateUserProfile(aNewUserProfile As BusinessLayer.Interfaces.Model.UserProfileFullDTO, aOldUserProfile As BusinessLayer.Interfaces.Model.UserProfileFullDTO, aRndvUpInstance As Global.RnD.Model.EF.RndvUp)
      ' The tracked row is changed in place and its lifecycle version is left as it is, unlike in
      ' InsertUserProfile.
      CustomMapper.Map(CType(aNewUserProfile, BusinessLayer.Interfaces.Model.UserProfileHeaderDTO), aRndvUpInstance)
      aRndvUpInstance.WHAT = What.Updated.ToString
    End Sub

  End Class
End Namespace
