#Region "Imports"

Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports System.Configuration
Imports System.Data.Entity.Core.EntityClient
Imports System.Data.SqlClient
Imports System.Reflection

#End Region

Namespace Common
  ''' <summary>
  ''' Lookup helpers shared by the sync code. The Resolve and Exists members map a source row to its
  ''' target counterpart by name or description, because ids differ between databases. The
  ''' Get...ByAssoc members read one database and throw SynchronizationException when the row is
  ''' missing.
  ''' </summary>
  Public Class SyncCommon
    Implements ISyncCommon

    ''' <summary>
    ''' True only when the source lifecycle exists and the target has a row with the same NAME and
    ''' VERSION.
    ''' </summary>
    Public Function LifeCycleExists(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aLC As Decimal?, ByVal aLCVersion As Decimal?) As Boolean Implements ISyncCommon.LifeCycleExists
      ' Check if the lifecycle-version exists in the target-db.
      Dim lResultLifeCycle As RndvLc = ResolveTargetLifeCycle(aSourceUnitOfWork, aTargetUnitOfWork, aLC, aLCVersion)
      If lResultLifeCycle Is Nothing Then Return False

      Return True
    End Function

    ''' <summary>
    ''' Self-targeting means the transition starts and ends in the same status, so aCurrentStatus is
    ''' passed as both from and to.
    ''' </summary>
    Public Function DoesSelfTargetingTransitionExist(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aLC As Decimal?, ByVal aLCVersion As Decimal?,
                                                     ByVal aCurrentStatus As Decimal?) As Boolean Implements ISyncCommon.DoesSelfTargetingTransitionExist

      ' Check if self targeting transition for the current status exists in the target-db.
      Dim lResultTransition As RndvLcTr = ResolveTargetTransition(aSourceUnitOfWork, aTargetUnitOfWork, aLC, aLCVersion, aCurrentStatus, aCurrentStatus)

      ' Nothing covers two cases: a missing lifecycle or status, and a missing transition.
      If lResultTransition Is Nothing Then Return False

      Return True
    End Function

    ''' <summary>
    ''' True only when the source status exists and a target status has the same SS_DESC.
    ''' </summary>
    Public Function StatusExists(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aSS As Decimal?) As Boolean Implements ISyncCommon.StatusExists
      ' Check if the status exists in the target-db.
      Dim lStatus As RndvSs = ResolveTargetStatus(aSourceUnitOfWork, aTargetUnitOfWork, aSS)
      If lStatus Is Nothing Then Return False

      Return True
    End Function


    ''' <summary>
    ''' Ids are not shared between databases. The source row is found by LC and VERSION, and its
    ''' NAME plus VERSION are then searched in the target. Example: source LC 12 version 3 named
    ''' "Default" maps to the target row with NAME "Default" and VERSION 3, whatever its LC is
    ''' there. Nothing is returned when either lookup finds no row. aLC and aLCVersion must carry
    ''' values because .Value is read on both.
    ''' </summary>
    Public Function ResolveTargetLifeCycle(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aLC As Decimal?, ByVal aLCVersion As Decimal?) As RndvLc Implements ISyncCommon.ResolveTargetLifeCycle

      ' Determine the displayed lifecycle and version in the source database.
      Dim lLifeCycle As RndvLc = aSourceUnitOfWork.LifeCycleRepository.Read().Where(Function(x) (x.LC = aLC.Value AndAlso x.VERSION = aLCVersion.Value)).FirstOrDefault() 'Find the life cycle an version in the source with the given id.

      ' Check that we have found a live cycle with the proper ID and version.
      If lLifeCycle IsNot Nothing Then

        ' Try to find the lifecylce and version in the target according to the name.
        Dim lTargetLifeCycle As RndvLc = aTargetUnitOfWork.LifeCycleRepository.Read().Where(Function(x) (x.NAME = lLifeCycle.NAME AndAlso x.VERSION = lLifeCycle.VERSION)).FirstOrDefault() 'Try to find the source lifecylce and version in the target.

        ' Check that we have the lifecycle in the target database
        Return lTargetLifeCycle

      End If

      ' The source lifecycle id and version did not match any row.
      Return Nothing
    End Function

    ''' <summary>
    ''' Statuses are mapped by SS_DESC text rather than by id, so a status whose description differs
    ''' between the databases does not resolve. aSS must carry a value because .Value is read on it.
    ''' No ordering is applied, so if two target statuses share a description, the first one
    ''' returned wins.
    ''' </summary>
    Public Function ResolveTargetStatus(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aSS As Decimal?) As RndvSs Implements ISyncCommon.ResolveTargetStatus
      ' Determine the displayed status in the source database.
      Dim lStatus As RndvSs = aSourceUnitOfWork.StatusesRepository.Read().Where(Function(x) (x.SS = aSS.Value)).FirstOrDefault()

      ' Check that we have the status in the source database.
      If lStatus IsNot Nothing Then

        ' Try to find the status in the target according to the description.
        Dim lTargetStatus As RndvSs = aTargetUnitOfWork.StatusesRepository.Read().Where(Function(x) (x.SS_DESC = lStatus.SS_DESC)).FirstOrDefault()

        ' Return status if found.
        Return lTargetStatus

      End If

      Return Nothing
    End Function

    ''' <summary>
    ''' The transition is searched with target ids only. LC and VERSION come from the resolved
    ''' target lifecycle, and SS_FROM and SS_TO come from the resolved target statuses. If any of
    ''' the three fails to resolve, the result is Nothing rather than an exception. Passing one
    ''' status as both from and to looks up a self-targeting transition.
    ''' </summary>
    Public Function ResolveTargetTransition(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aLC As Decimal?, ByVal aLCVersion As Decimal?,
                                            ByVal aFromStatus As Decimal?, ByVal aToStatus As Decimal?) As RndvLcTr
      ' Determine the displayed lifecycle and version in the source database.
      Dim lLc As RndvLc = ResolveTargetLifeCycle(aSourceUnitOfWork, aTargetUnitOfWork, aLC, aLCVersion)

      ' Determine the From status in the target database.
      Dim lFromStatus As RndvSs = ResolveTargetStatus(aSourceUnitOfWork, aTargetUnitOfWork, aFromStatus)

      ' Determine the To status in the target database.
      Dim lToStatus As RndvSs = ResolveTargetStatus(aSourceUnitOfWork, aTargetUnitOfWork, aToStatus)

      ' Check that all prerequisite are fulfilled.
      If lLc IsNot Nothing AndAlso lFromStatus IsNot Nothing AndAlso lToStatus IsNot Nothing Then

        ' All prerequisites are fulfilled -> Try to find the transition in the target database.
        Return aTargetUnitOfWork.LifeCycleTransitionsRepository.Read().Where(Function(x) (
                                                                               x.LC = lLc.LC AndAlso
                                                                               x.VERSION = lLc.VERSION AndAlso
                                                                               x.SS_FROM = lFromStatus.SS AndAlso
                                                                               x.SS_TO = lToStatus.SS)).FirstOrDefault()
      End If

      ' The transition cannot be found in the target database
      Return Nothing
    End Function

    ''' <summary>
    ''' Unwraps an Entity Framework connection string to its SQL Server part and returns the Initial
    ''' Catalog. Example: provider connection string "Data Source=srv;Initial Catalog=LabDb" yields
    ''' "LabDb". Both builders parse their input when constructed and throw on a malformed string.
    ''' </summary>
    Public Function GetDatabaseName(ByVal aEntityConnectionString As String) As String Implements ISyncCommon.GetDatabaseName
      Dim lEntityConnection As EntityConnectionStringBuilder = New EntityConnectionStringBuilder(aEntityConnectionString)
      Dim lSqlConnection As SqlConnectionStringBuilder = New SqlConnectionStringBuilder(lEntityConnection.ProviderConnectionString)
      Dim lDBName As String = lSqlConnection.InitialCatalog

      Return lDBName
    End Function

    Public Function GetConnectionString(aConnectionStringName As String) As String Implements ISyncCommon.GetConnectionString
      ' This is checked first so that an unknown name is logged and raised as a
      ' SynchronizationException naming it. Without it, the lookup below would fail on Nothing.
      If (ConfigurationManager.ConnectionStrings(aConnectionStringName) Is Nothing) Then
        Logger.Instance.ErrorFormat("The provided connection name '{0}' does not exist.", aConnectionStringName)
        Throw New Exceptions.SynchronizationException("The provided connection name '{0}' does not exist.", aConnectionStringName)
      End If

      Return ConfigurationManager.ConnectionStrings(aConnectionStringName).ConnectionString
    End Function

    ''' <summary>
    ''' A version of -1 is a marker meaning "the row with ACTIVE = 1". Any other value must equal
    ''' VERSION exactly. This overload takes a non-nullable version, so only -1 selects the active
    ''' row. The Decimal? overloads below also treat Nothing that way. Instead of returning Nothing,
    ''' a SynchronizationException is thrown, with a different message for the active case and the
    ''' specific-version case.
    ''' </summary>
    Public Function GetAttributeByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal) As RndvAu Implements ISyncCommon.GetAttributeByAssocIdAndVersion
      Dim lAttribute As RndvAu

      ' If the associated version is -1 then we want to get the active version of the attribute.
      If aVersionFromAssociation = -1D Then

        lAttribute = aUnitOfWork.AttributeDefinitionRepository.Read().Where(Function(x) x.AU = aIDFromAssociation And CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else

        lAttribute = aUnitOfWork.AttributeDefinitionRepository.Read().Where(Function(x) x.AU = aIDFromAssociation And x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the attribute and version.
      End If

      If lAttribute Is Nothing Then ' If no attribute with the given version is found throw the exception.
        If aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Attribute.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.Attribute.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.ToString("."))      'Throw the custom exception.
        End If
      End If

      Return lAttribute
    End Function

    ''' <summary>
    ''' Same version rules as GetAttributeByAssocIdAndVersion: -1 selects the ACTIVE = 1 row, and
    ''' any other value must match VERSION.
    ''' </summary>
    Public Function GetLayoutByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal) As RndvLy Implements ISyncCommon.GetLayoutByAssocIdAndVersion
      Dim lLayout As RndvLy

      ' If the associated version is -1 then we want to get the active version of the layout.
      If aVersionFromAssociation = -1D Then
        lLayout = aUnitOfWork.LayoutRepository.Read().Where(Function(x) x.LY = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lLayout = aUnitOfWork.LayoutRepository.Read().Where(Function(x) x.LY = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the layout and version.
      End If

      If lLayout Is Nothing Then ' If no layout with the given version is found throw the exception.

        If aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Layout.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.Layout.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.ToString("."))      'Throw the custom exception.
        End If
      End If

      Return lLayout
    End Function

    ''' <summary>
    ''' Same version rules as GetAttributeByAssocIdAndVersion. It throws rather than returning
    ''' Nothing.
    ''' </summary>
    Public Function GetTaskByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal) As RndvTk Implements ISyncCommon.GetTaskByAssocIdAndVersion
      Dim lTask As RndvTk

      ' If the associated version is -1 then we want to get the active version of the task.
      If aVersionFromAssociation = -1D Then
        lTask = aUnitOfWork.TaskRepository.Read().Where(Function(x) x.TK = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lTask = aUnitOfWork.TaskRepository.Read().Where(Function(x) x.TK = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the task and version.
      End If

      If lTask Is Nothing Then ' If no task with the given version is found throw the exception.

        If aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Task.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.Task.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.ToString("."))      'Throw the custom exception.
        End If
      End If

      Return lTask
    End Function

    ''' <summary>
    ''' Same version rules as GetAttributeByAssocIdAndVersion. It throws rather than returning
    ''' Nothing.
    ''' </summary>
    Public Function GetChartTypeByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal) As RndvCy Implements ISyncCommon.GetChartTypeByAssocIdAndVersion
      Dim lChartType As RndvCy

      ' If the associated version is -1 then we want to get the active version of the chart type.
      If aVersionFromAssociation = -1D Then
        lChartType = aUnitOfWork.ChartTypeRepository.Read().Where(Function(x) x.CY = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lChartType = aUnitOfWork.ChartTypeRepository.Read().Where(Function(x) x.CY = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the chart and version.
      End If

      If lChartType Is Nothing Then ' If no chart with the given version is found throw the exception.

        If aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.ChartType.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.ChartType.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.ToString("."))      'Throw the custom exception.
        End If
      End If

      Return lChartType
    End Function

    ''' <summary>
    ''' Nothing and -1 both select the ACTIVE = 1 row. Any other value must match VERSION exactly.
    ''' </summary>
    Public Function GetInfoFieldByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal?) As RndvIe Implements ISyncCommon.GetInfoFieldByAssocIdAndVersion
      Dim lInfoField As RndvIe

      ' If the associated version is -1 then we want to get the active version of the info field.
      If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
        lInfoField = aUnitOfWork.InfoFieldDefinitionRepository.Read().Where(Function(x) x.IE = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lInfoField = aUnitOfWork.InfoFieldDefinitionRepository.Read().Where(Function(x) x.IE = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the info field and version.
      End If

      If lInfoField Is Nothing Then ' If no info field with the given version is found throw the exception.

        If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.InfoField.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.InfoField.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.Value.ToString(".")) 'Throw the custom exception.
        End If
      End If

      Return lInfoField
    End Function

    ''' <summary>
    ''' Nothing and -1 both select the active method. Missing rows throw rather than return Nothing.
    ''' </summary>
    Public Function GetMethodByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal?) As RndvMt Implements ISyncCommon.GetMethodByAssocIdAndVersion
      Dim lMethod As RndvMt

      ' If the associated version is -1 then we want to get the active version of the method.
      If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
        lMethod = aUnitOfWork.MethodDefinitionRepository.Read().Where(Function(x) x.MT = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lMethod = aUnitOfWork.MethodDefinitionRepository.Read().Where(Function(x) x.MT = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the method and version.
      End If

      If lMethod Is Nothing Then ' If no method with the given version is found throw the exception.

        If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Method.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.Method.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.Value.ToString(".")) 'Throw the custom exception.
        End If
      End If

      Return lMethod
    End Function

    ''' <summary>
    ''' Nothing and -1 both select the active parameter. Missing rows throw rather than return
    ''' Nothing.
    ''' </summary>
    Public Function GetParameterByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal?) As RndvPr Implements ISyncCommon.GetParameterByAssocIdAndVersion
      Dim lParameter As RndvPr

      ' If the associated version is -1 then we want to get the active version of the parameter.
      If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
        lParameter = aUnitOfWork.ParameterDefinitionRepository.Read().Where(Function(x) x.PR = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lParameter = aUnitOfWork.ParameterDefinitionRepository.Read().Where(Function(x) x.PR = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the parameter and version.
      End If

      If lParameter Is Nothing Then ' If no parameter with the given version is found throw the exception.

        If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Parameter.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.Parameter.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.Value.ToString(".")) 'Throw the custom exception.
        End If
      End If

      Return lParameter
    End Function


    ''' <summary>
    ''' Returns Nothing when no profile has this id. ACTIVE is not checked. Count and First each run
    ''' their own query.
    ''' </summary>
    Public Function GetUserProfileDescription(ByVal aUnitOfWork As IUnitOfWork, aUserProfileId As Decimal) As String Implements ISyncCommon.GetUserProfileDescription
      Dim lUserProfileDescription As String = Nothing

      Dim lUserProfiles As IQueryable(Of RndvUp) = aUnitOfWork.UserProfileRepository.Read().Where(Function(x) x.UP = aUserProfileId)

      If lUserProfiles IsNot Nothing AndAlso lUserProfiles.Count > 0 Then ' If User Profile available

        Dim lUserProfile As RndvUp = lUserProfiles.First() 'Get User Profile

        lUserProfileDescription = lUserProfile.DESCRIPTION
      End If

      Return lUserProfileDescription
    End Function

    ''' <summary>
    ''' Returns Nothing when no user has this id. ACTIVE is not checked. Count and First each run
    ''' their own query.
    ''' </summary>
    Public Function GetUserName(ByVal aUnitOfWork As IUnitOfWork, aUserId As Decimal) As String Implements ISyncCommon.GetUserName
      Dim lUserName As String = Nothing

      Dim lUsers As IQueryable(Of RndvUs) = aUnitOfWork.UserRepository.Read().Where(Function(x) x.US = aUserId)

      If lUsers IsNot Nothing AndAlso lUsers.Count > 0 Then ' If user available

        Dim lUser As RndvUs = lUsers.First() 'Get user

        lUserName = lUser.USERNAME
      End If

      Return lUserName
    End Function

    ''' <summary>
    ''' Profiles are found by DESCRIPTION and only if ACTIVE = 1. The message carries the connection
    ''' name of the unit of work, so a failure on the source can be told apart from one on the
    ''' target.
    ''' </summary>
    Public Function GetUserProfileByDescription(ByVal aUnitOfWork As IUnitOfWork, ByVal aUserProfileDescription As String) As RndvUp Implements ISyncCommon.GetUserProfileByDescription
      Dim lUserProfile As RndvUp = Nothing

      lUserProfile = aUnitOfWork.UserProfileRepository.Read().Where(Function(x) x.DESCRIPTION = aUserProfileDescription AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version

      If lUserProfile Is Nothing Then ' If no user profile with the given version is found throw the exception.
        Throw New Exceptions.SynchronizationException("No active User Profile found with Description ""{0}"" in database ""{1}""",
                                                      aUserProfileDescription.ToString(),
                                                      aUnitOfWork.GetDatabaseConnectionName()) 'Throw the custom exception.
      End If

      Return lUserProfile
    End Function

    ''' <summary>
    ''' Users are found by USERNAME and only if ACTIVE = 1. The message names the database
    ''' connection that lacks the user.
    ''' </summary>
    Public Function GetUserByUsername(ByVal aUnitOfWork As IUnitOfWork, ByVal aUsername As String) As RndvUs Implements ISyncCommon.GetUserByUsername
      Dim lUser As RndvUs = aUnitOfWork.UserRepository.Read().Where(Function(x) x.USERNAME = aUsername AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version

      If lUser Is Nothing Then ' If no user with the given version is found throw the exception.
        Throw New Exceptions.SynchronizationException("No active User found with Username ""{0}"" in database ""{1}""",
                                                      aUsername.ToString(),
                                                      aUnitOfWork.GetDatabaseConnectionName()) 'Throw the custom exception.
      End If

      Return lUser
    End Function

    ''' <summary>
    ''' Returns 0 for a profile with no users or for an unknown id. It never throws for a missing
    ''' profile.
    ''' </summary>
    Public Function GetUserProfileUsersCount(ByVal aUnitOfWork As IUnitOfWork, aUserProfileId As Decimal) As Integer Implements ISyncCommon.GetUserProfileUsersCount
      Dim lUserProfileUsersCount As Integer
      Dim lUserProfileUsers As IQueryable(Of RndvUpUs) = aUnitOfWork.UserProfileUsersRepository.Read().Where(Function(x) x.UP = aUserProfileId)
      lUserProfileUsersCount = lUserProfileUsers.Count()
      Return lUserProfileUsersCount
    End Function

    ''' <summary>
    ''' Nothing and -1 both select the active info profile. Missing rows throw rather than return
    ''' Nothing.
    ''' </summary>
    Public Function GetInfoProfileByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal?) As RndvIp Implements ISyncCommon.GetInfoProfileByAssocIdAndVersion
      Dim lInfoProfile As RndvIp

      ' If the associated version is -1 then we want to get the active version of the info profile.
      If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
        lInfoProfile = aUnitOfWork.InfoProfileRepository.Read().Where(Function(x) x.IP = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lInfoProfile = aUnitOfWork.InfoProfileRepository.Read().Where(Function(x) x.IP = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the info profile and version.
      End If

      If lInfoProfile Is Nothing Then ' If no info profile with the given version is found throw the exception.

        If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.InfoProfile.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.InfoProfile.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.Value.ToString(".")) 'Throw the custom exception.
        End If
      End If

      Return lInfoProfile
    End Function

    ''' <summary>
    ''' There is no version argument, so only the row with ACTIVE = 1 is accepted. An inactive
    ''' template with this id throws as missing.
    ''' </summary>
    Public Function GetEventTemplateByAssocId(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal) As RndvEt Implements ISyncCommon.GetEventTemplateByAssocId
      Dim lEventTemplate As RndvEt = aUnitOfWork.EventTemplateRepository.Read().Where(Function(x) x.ET = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version

      If lEventTemplate Is Nothing Then ' If no event template is found, throw the exception.
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                      ObjectType.EventTemplate.ToString(),
                                                      aIDFromAssociation.ToString())      'Throw the custom exception.
      End If

      Return lEventTemplate
    End Function

    ''' <summary>
    ''' Besides id and version, CONTEXT and all five CONTEXT_KEY values must match exactly. The
    ''' active-version branch filters on them too. A profile stored under other context keys is
    ''' therefore treated as missing, and the message lists every key so the mismatch can be seen.
    ''' </summary>
    Public Function GetParameterProfileByAssocIdAndVersionAndContextAndContextKeys(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal?, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String,
                                                                                   aKey5 As String) As RndvPp Implements ISyncCommon.GetParameterProfileByAssocIdAndVersionAndContextAndContextKeys
      Dim lParameterProfile As RndvPp

      ' If the associated version is -1 then we want to get the active version of the parameter profile.
      If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
        lParameterProfile = aUnitOfWork.ParameterProfileRepository.Read().Where(Function(x) x.PP = aIDFromAssociation AndAlso
                                                                                  x.CONTEXT = aContext AndAlso x.CONTEXT_KEY1 = aKey1 AndAlso x.CONTEXT_KEY2 = aKey2 AndAlso
                                                                                  x.CONTEXT_KEY3 = aKey3 AndAlso x.CONTEXT_KEY4 = aKey4 AndAlso x.CONTEXT_KEY5 = aKey5 AndAlso
                                                                                  CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lParameterProfile = aUnitOfWork.ParameterProfileRepository.Read().Where(Function(x) x.PP = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation AndAlso
                                                                                  x.CONTEXT = aContext AndAlso
                                                                                  x.CONTEXT_KEY1 = aKey1 AndAlso x.CONTEXT_KEY2 = aKey2 AndAlso x.CONTEXT_KEY3 = aKey3 AndAlso
                                                                                  x.CONTEXT_KEY4 = aKey4 AndAlso x.CONTEXT_KEY5 = aKey5
                                                                                 ).FirstOrDefault()   'Find the parameter profile and version.
      End If

      If lParameterProfile Is Nothing Then ' If no parameter profile with the given version is found throw the exception.

        If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}"", Context ""{2}"", Contextkey1 ""{3}"", Contextkey2 ""{4}"", Contextkey3 ""{5}"", ContextKey4 ""{6}"", Contextkey5 ""{7}""",
                                                        ObjectType.ParameterProfile.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aContext.ToString(),
                                                                        aKey1,
                                                                        aKey2,
                                                                        aKey3,
                                                                        aKey4,
                                                                        aKey5)      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"", version ""{2}"", Context ""{3}"", Contextkey1 ""{4}"", Contextkey2 ""{5}"", Contextkey3 ""{6}"", ContextKey4 ""{7}"", Contextkey5 ""{8}""  not found",
                                                        ObjectType.ParameterProfile.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.Value.ToString("."),
                                                                            aContext.ToString(),
                                                                            aKey1,
                                                                            aKey2,
                                                                            aKey3,
                                                                            aKey4,
                                                                            aKey5)      'Throw the custom exception.
        End If
      End If

      Return lParameterProfile
    End Function

    ''' <summary>
    ''' Unlike the overload above, context and context keys are ignored. If one PP has active rows
    ''' under several contexts, the first row the query returns is used, with no ordering applied.
    ''' </summary>
    Public Function GetParameterProfileByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal?) As RndvPp Implements ISyncCommon.GetParameterProfileByAssocIdAndVersion
      Dim lParameterProfile As RndvPp

      ' If the associated version is -1 then we want to get the active version of the parameter.
      If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
        lParameterProfile = aUnitOfWork.ParameterProfileRepository.Read().Where(Function(x) x.PP = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lParameterProfile = aUnitOfWork.ParameterProfileRepository.Read().Where(Function(x) x.PP = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the parameter and version.
      End If

      If lParameterProfile Is Nothing Then ' If no parameter with the given version is found throw the exception.

        If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.ParameterProfile.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.ParameterProfile.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.Value.ToString(".")) 'Throw the custom exception.
        End If
      End If

      Return lParameterProfile
    End Function


    ''' <summary>
    ''' Nothing and -1 both select the active sample type. Missing rows throw rather than return
    ''' Nothing.
    ''' </summary>
    Public Function GetSampleTypeByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal?) As RndvSt Implements ISyncCommon.GetSampleTypeByAssocIdAndVersion
      Dim lSampleType As RndvSt

      ' If the associated version is -1 then we want to get the active version of the sample type.
      If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
        lSampleType = aUnitOfWork.SampleTypeRepository.Read().Where(Function(x) x.ST = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lSampleType = aUnitOfWork.SampleTypeRepository.Read().Where(Function(x) x.ST = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the sample type and version.
      End If

      If lSampleType Is Nothing Then ' If no sample type with the given version is found throw the exception.

        If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.SampleType.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.SampleType.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.Value.ToString(".")) 'Throw the custom exception.
        End If
      End If

      Return lSampleType
    End Function

    ''' <summary>
    ''' Nothing and -1 both select the active request type. Missing rows throw rather than return
    ''' Nothing.
    ''' </summary>
    Public Function GetRequestTypeByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal?) As RndvRt Implements ISyncCommon.GetRequestTypeByAssocIdAndVersion
      Dim lRequestType As RndvRt

      ' If the associated version is -1 then we want to get the active version of the RT.
      If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
        lRequestType = aUnitOfWork.RequestTypeRepository.Read().Where(Function(x) x.RT = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lRequestType = aUnitOfWork.RequestTypeRepository.Read().Where(Function(x) x.RT = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the RT and version.
      End If

      If lRequestType Is Nothing Then ' If no RT with the given version is found throw the exception.

        If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.RequestType.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.RequestType.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.Value.ToString(".")) 'Throw the custom exception.
        End If
      End If

      Return lRequestType
    End Function


    ''' <summary>
    ''' Reads the single DATABASE_VERSION setting row and returns its SETTING_VALUE as stored text.
    ''' It throws, naming the connection, when the row is absent.
    ''' </summary>
    Public Function GetDatabaseVersion(aUnitOfWork As IUnitOfWork) As String Implements ISyncCommon.GetDatabaseVersion

      Dim lVersion As RndvSystem = aUnitOfWork.SystemRepository.Read().FirstOrDefault(Function(x) x.SETTING_NAME.Equals("DATABASE_VERSION"))

      If lVersion Is Nothing Then ' If no database version is found throw the exception.
        Throw New Exceptions.SynchronizationException("Version of Database ""{0}"" not found",
                                                      aUnitOfWork.GetDatabaseConnectionName()) 'Throw the custom exception.
      End If

      Return lVersion.SETTING_VALUE

    End Function

    ''' <summary>
    ''' Both versions are read before they are compared, so a missing DATABASE_VERSION row on either
    ''' side throws from GetDatabaseVersion before the mismatch check runs. String.Equals compares
    ''' the stored text exactly, case-sensitive and ordinal, so "5.1" and "5.1.0" count as different
    ''' versions and block the transfer.
    ''' </summary>
    Public Sub CheckDatabasesCompatibility(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork) Implements ISyncCommon.CheckDatabasesCompatibility
      'Get the version of the source and target DBs
      Dim lSourceDbVersion As String = GetDatabaseVersion(aSourceUnitOfWork)
      Dim lTargetDbVersion As String = GetDatabaseVersion(aTargetUnitOfWork)

      'If the versions are not equal throw an exception
      If Not String.Equals(lSourceDbVersion, lTargetDbVersion) Then
        Dim lSourceDbName As String = aSourceUnitOfWork.GetDatabaseConnectionName()
        Dim lTargetDbName As String = aTargetUnitOfWork.GetDatabaseConnectionName()
        ' The translated text is formatted with three values: {0} the target connection name, {1}
        ' the source version and {2} the target version. The source session's culture picks the
        ' language. If translation fails, the bare key is formatted instead, and since it has no
        ' placeholders the message is just the key. The mismatch is logged at Info level before
        ' the same text is thrown.
        Logger.Instance.InfoFormat(String.Format(GetTranslatedException(aSourceUnitOfWork.Session, "SourceAndTargetDbVersionNotEquals"), lTargetDbName, lSourceDbVersion, lTargetDbVersion))
        Throw New Exceptions.SynchronizationException(String.Format(GetTranslatedException(aSourceUnitOfWork.Session, "SourceAndTargetDbVersionNotEquals"), lTargetDbName, lSourceDbVersion, lTargetDbVersion))
      End If
    End Sub

    ''' <summary>
    ''' Nothing and -1 both select the active equipment. Missing rows throw rather than return
    ''' Nothing.
    ''' </summary>
    Public Function GetEquipmentByAssocIdAndVersion(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal, aVersionFromAssociation As Decimal?) As RndvEq Implements ISyncCommon.GetEquipmentByAssocIdAndVersion
      Dim lEquipment As RndvEq

      ' If the associated version is -1 then we want to get the active version of the equipment.
      If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
        lEquipment = aUnitOfWork.EquipmentRepository.Read().Where(Function(x) x.EQ = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1).FirstOrDefault()     'Find the active version
      Else
        lEquipment = aUnitOfWork.EquipmentRepository.Read().Where(Function(x) x.EQ = aIDFromAssociation AndAlso x.VERSION = aVersionFromAssociation).FirstOrDefault()   'Find the equipment and version.
      End If

      If lEquipment Is Nothing Then ' If no equipment with the given version is found throw the exception.

        If aVersionFromAssociation Is Nothing OrElse aVersionFromAssociation = -1D Then
          Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Equipment.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.
        Else
          Throw New Exceptions.SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found",
                                                        ObjectType.Equipment.ToString(),
                                                        aIDFromAssociation.ToString(),
                                                        aVersionFromAssociation.Value.ToString(".")) 'Throw the custom exception.
        End If
      End If

      Return lEquipment
    End Function

    ''' <summary>
    ''' Matched by EQ_TP only. Neither ACTIVE nor a version is filtered, although the message speaks
    ''' of an active version.
    ''' </summary>
    Public Function GetEquipmentTypeByAssocId(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal) As RndvEqTp Implements ISyncCommon.GetEquipmentTypeByAssocId
      Dim lEquipTp As RndvEqTp = aUnitOfWork.EquipmentTypeRepository.Read.FirstOrDefault(Function(x) x.EQ_TP = aIDFromAssociation)

      If lEquipTp Is Nothing Then ' If no equipment type with the given version is found throw the exception.

        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.EquipmentType.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.

      End If

      Return lEquipTp
    End Function

    ''' <summary>
    ''' Matched by CP only. Neither ACTIVE nor a version is filtered, although the message speaks of
    ''' an active version.
    ''' </summary>
    Public Function GetComponentByAssocId(aUnitOfWork As IUnitOfWork, aIDFromAssociation As Decimal) As RndvCp Implements ISyncCommon.GetComponentByAssocId
      Dim lComponent As RndvCp = aUnitOfWork.ComponentRepository.Read.FirstOrDefault(Function(x) x.CP = aIDFromAssociation)

      If lComponent Is Nothing Then ' If no component with the given version is found throw the exception.

        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Component.ToString(),
                                                        aIDFromAssociation.ToString())      'Throw the custom exception.

      End If

      Return lComponent
    End Function

    ''' <summary>
    ''' True only when the source equipment type exists and a target type has the same SHORT_DESC.
    ''' </summary>
    Public Function EquipmentTypeExists(aSourceUnitOfWork As IUnitOfWork, aTargetUnitOfWork As IUnitOfWork, ByVal aEqTp As Decimal) As Boolean Implements ISyncCommon.EquipmentTypeExists
      ' Check if the equipment type exists in the target-db.
      Dim lResultEquipmentType As RndvEqTp = ResolveTargetEquipmentType(aSourceUnitOfWork, aTargetUnitOfWork, aEqTp)
      If lResultEquipmentType Is Nothing Then Return False

      Return True
    End Function

    ''' <summary>
    ''' Equipment types are matched across databases by SHORT_DESC, and ACTIVE is not considered on
    ''' either side. Nothing is returned when the source id is unknown or no target type carries
    ''' that description.
    ''' </summary>
    Public Function ResolveTargetEquipmentType(aSourceUnitOfWork As IUnitOfWork, aTargetUnitOfWork As IUnitOfWork, ByVal aEqTp As Decimal) As RndvEqTp Implements ISyncCommon.ResolveTargetEquipmentType
      ' Determine the displayed equipment type in the source database.
      Dim lSourceEquipmentType As RndvEqTp = aSourceUnitOfWork.EquipmentTypeRepository.Read().FirstOrDefault(Function(x) x.EQ_TP = aEqTp) ' Find the equipment type in the source with the given id.

      ' Check that all prerequisite are fulfilled.
      If lSourceEquipmentType IsNot Nothing Then

        ' All prerequisites are fulfilled -> Try to find the equipment type in the target database.
        Return aTargetUnitOfWork.EquipmentTypeRepository.Read().FirstOrDefault(Function(x) x.SHORT_DESC = lSourceEquipmentType.SHORT_DESC)

      End If

      ' Name of the equipment type not found in the target database
      Return Nothing
    End Function

    ''' <summary>
    ''' Maps the connection names shown to the user onto the effective configured names. A target is
    ''' accepted only if it is listed under the chosen source's TargetConnections, so allowed pairs
    ''' are defined per source. The ByRef outputs are assigned only when both names resolve.
    ''' Otherwise an exception is thrown and they keep whatever they held.
    ''' </summary>
    Public Sub GetEffectiveConnectionStrings(aSourceDisplayedConnectionName As String, aTargetDisplayedConnectionName As String, ByRef aSourceEffectiveConnectionName As String, ByRef aTargetEffectiveCOnnectionName As String) Implements ISyncCommon.GetEffectiveConnectionStrings
      'Get connection strings configuration
      Dim lConnectionStrings = RnD.Common.Configuration.RnDSuiteConfiguration.ReadConfiguration()
      ' Nothing here means the sync section is absent from the configuration, and no connection
      ' can be resolved.
      If (lConnectionStrings Is Nothing) Then
        Logger.Instance.ErrorFormat("There is no configuration provided for the Glossary Synchronization Module in the web.config.")
        Throw New Exceptions.SynchronizationException("There is no configuration provided for the Glossary Synchronization Module in the web.config.")
      End If

      'First check if the displayed connection name exists
      Dim lSourceConnection As RnD.Common.Configuration.Sections.GlossarySync.ConnectionElement = Nothing
      If (lConnectionStrings.GlossarySync.Connections(aSourceDisplayedConnectionName) Is Nothing) Then
        Logger.Instance.ErrorFormat("The given source connection ""{0}"" is not defined in the configuration.", aSourceDisplayedConnectionName)
        Throw New Exceptions.SynchronizationException("The given source connection ""{0}"" is not defined in the configuration.", aSourceDisplayedConnectionName)
      Else
        lSourceConnection = lConnectionStrings.GlossarySync.Connections(aSourceDisplayedConnectionName)
      End If

      'Second, check also if the target connection is defined for the displayed name.
      Dim lTargetConnection As RnD.Common.Configuration.Sections.GlossarySync.TargetConnectionElement = Nothing
      ' lSourceConnection is never Nothing here, because the branch above throws when the source
      ' is undefined.
      If (lSourceConnection.TargetConnections(aTargetDisplayedConnectionName) Is Nothing) Then
        Logger.Instance.ErrorFormat("There is no target connection ""{0}"" defined for source connection {1} in the configuration.", aTargetDisplayedConnectionName, aSourceDisplayedConnectionName)
        Throw New Exceptions.SynchronizationException("There is no target connection ""{0}"" defined for source connection {1} in the configuration.", aTargetDisplayedConnectionName, aSourceDisplayedConnectionName)
      Else
        lTargetConnection = lSourceConnection.TargetConnections(aTargetDisplayedConnectionName)
      End If

      'At this point both the source and target connection must be defined, so the source and target “name in config” are defined.
      aSourceEffectiveConnectionName = lSourceConnection.Effective
      aTargetEffectiveCOnnectionName = lTargetConnection.Effective

      Logger.Instance.InfoFormat("Effective connection strings identified. Transfer id performed from {0}/{1} to {2}/{3}.", aSourceDisplayedConnectionName, aSourceEffectiveConnectionName, aTargetDisplayedConnectionName, aTargetEffectiveCOnnectionName)
    End Sub

    ''' <summary>
    ''' Versionless lookup: only the row with ACTIVE = 1 counts. An inactive regulation with this id
    ''' throws as missing.
    ''' </summary>
    Public Function GetRegulationByAssocId(aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvReg Implements ISyncCommon.GetRegulationByAssocId
      Dim lRegulation As RndvReg = aUnitOfWork.RegulationRepository.Read().FirstOrDefault(Function(x) (x.REG = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1))

      'Throw an exception if the active regulation is not found
      If lRegulation Is Nothing Then
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Regulation.ToString(),
                                                        aIDFromAssociation.ToString())
      End If

      Return lRegulation
    End Function

    ''' <summary>
    ''' Only the allergen row with ACTIVE = 1 counts. An inactive one throws as missing.
    ''' </summary>
    Public Function GetAllergenByAssocId(aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvAl Implements ISyncCommon.GetAllergenByAssocId
      Dim lAllergen As RndvAl = aUnitOfWork.AllergenRepository.Read().FirstOrDefault(Function(x) (x.AL = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1))

      'Throw an exception if the active Allergen is not found
      If lAllergen Is Nothing Then
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Allergen.ToString(),
                                                        aIDFromAssociation.ToString())
      End If

      Return lAllergen
    End Function

    ''' <summary>
    ''' Only the location row with ACTIVE = 1 counts. An inactive one throws as missing.
    ''' </summary>
    Public Function GetLocationByAssocId(aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvLo Implements ISyncCommon.GetLocationByAssocId
      Dim lLocation As RndvLo = aUnitOfWork.LocationRepository.Read().FirstOrDefault(Function(x) (x.LO = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1))

      'Throw an exception if the active Location is not found
      If lLocation Is Nothing Then
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Location.ToString(),
                                                        aIDFromAssociation.ToString())
      End If

      Return lLocation
    End Function

    ''' <summary>
    ''' Only the location type row with ACTIVE = 1 counts. An inactive one throws as missing.
    ''' </summary>
    Public Function GetLocationTypeByAssocId(aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvLoType Implements ISyncCommon.GetLocationTypeByAssocId
      Dim lLocationType As RndvLoType = aUnitOfWork.LocationTypeRepository.Read().FirstOrDefault(Function(x) (x.LO_TYPE = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1))

      'Throw an exception if the active LocationType is not found
      If lLocationType Is Nothing Then
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.LocationType.ToString(),
                                                        aIDFromAssociation.ToString())
      End If

      Return lLocationType
    End Function

    ''' <summary>
    ''' Only the synonym row with ACTIVE = 1 counts. An inactive one throws as missing.
    ''' </summary>
    Public Function GetSynonymByAssocId(aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvSyn Implements ISyncCommon.GetSynonymByAssocId
      Dim lSynonym As RndvSyn = aUnitOfWork.SynonymRepository.Read().FirstOrDefault(Function(x) (x.SY = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1))

      'Throw an exception if the active synonym is not found
      If lSynonym Is Nothing Then
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Synonym.ToString(),
                                                        aIDFromAssociation.ToString())
      End If

      Return lSynonym
    End Function

    ''' <summary>
    ''' Only the component group row with ACTIVE = 1 counts. An inactive one throws as missing.
    ''' </summary>
    Public Function GetComponentGroupByAssocId(aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvGr Implements ISyncCommon.GetComponentGroupByAssocId
      Dim lComponentGroup As RndvGr = aUnitOfWork.ComponentGroupRepository.Read().FirstOrDefault(Function(x) (x.GR = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1))

      'Throw an exception if the active componentGroup is not found
      If lComponentGroup Is Nothing Then
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.ComponentGroup.ToString(),
                                                        aIDFromAssociation.ToString())
      End If

      Return lComponentGroup
    End Function

    ''' <summary>
    ''' Only the component function row with ACTIVE = 1 counts. An inactive one throws as missing.
    ''' </summary>
    Public Function GetComponentFunctionByAssocId(aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvFn Implements ISyncCommon.GetComponentFunctionByAssocId
      Dim lComponentFunction As RndvFn = aUnitOfWork.ComponentFunctionRepository.Read().FirstOrDefault(Function(x) (x.FN = aIDFromAssociation AndAlso CType(x.ACTIVE, Integer) = 1))

      'Throw an exception if the active componentFunction is not found
      If lComponentFunction Is Nothing Then
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.ComponentFunction.ToString(),
                                                        aIDFromAssociation.ToString())
      End If

      Return lComponentFunction
    End Function

    ''' <summary>
    ''' Matched by SS alone with no ACTIVE filter, through StatusRepository rather than the
    ''' StatusesRepository used by ResolveTargetStatus.
    ''' </summary>
    Public Function GetStatusByAssocId(aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvSs Implements ISyncCommon.GetStatusByAssocId
      Dim lStatus As RndvSs = aUnitOfWork.StatusRepository.Read().FirstOrDefault(Function(x) (x.SS = aIDFromAssociation))

      'Throw an exception if the Status is not found
      If lStatus Is Nothing Then
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.Status.ToString(),
                                                        aIDFromAssociation.ToString())
      End If

      Return lStatus
    End Function

    ''' <summary>
    ''' Matched by LCTYPE alone with no ACTIVE filter. The message still uses the "active version"
    ''' wording.
    ''' </summary>
    Public Function GetLifeCycleTypeByAssocId(aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvLcType Implements ISyncCommon.GetLifeCycleTypeByAssocId
      Dim lLcType As RndvLcType = aUnitOfWork.LifeCycleTypeRepository.Read().FirstOrDefault(Function(x) (x.LCTYPE = aIDFromAssociation))

      'Throw an exception if the life cycle type is not found
      If lLcType Is Nothing Then
        Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
                                                        ObjectType.LifeCycleType.ToString(),
                                                        aIDFromAssociation.ToString())
      End If

      Return lLcType
    End Function

    ''' <summary>
    ''' Any exception while translating is caught, and the key itself is returned in its place. This
    ''' covers a null or unknown culture name, a missing "Resources" setting, and a missing resource
    ''' file.
    ''' </summary>
    Private Function GetTranslatedException(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection), message As String) As String
      Try
        'Get the translation of the exception
        'Get the user culture
        Dim lUserCulture As String = aSession.UserApplicationCulture
        Dim lUserCultureInfo As New Globalization.CultureInfo(lUserCulture)
        Dim lResourceManager As Resources.ResourceManager = GetResource("BusinessExceptions")
        Dim lTranslation As String = lResourceManager.GetString(message, lUserCultureInfo)
        If lTranslation Is Nothing Then Return message
        Return lTranslation
      Catch ex As Exception
        Return message
      End Try
    End Function

    Private Function GetResource(ByVal aResourceName As String) As Resources.ResourceManager
      ' The "Resources" app setting names a folder, and environment variables in it are expanded
      ' first. For example, %ProgramData%\Res becomes a full path. The manager reads standalone
      ' .resources files named after aResourceName and the culture, such as
      ' BusinessExceptions.de-DE.resources. A new manager is created on every call.
      Return Resources.ResourceManager.CreateFileBasedResourceManager(aResourceName, Environment.ExpandEnvironmentVariables(ConfigurationManager.AppSettings.Get("Resources")), Nothing)
    End Function

  End Class
End Namespace
