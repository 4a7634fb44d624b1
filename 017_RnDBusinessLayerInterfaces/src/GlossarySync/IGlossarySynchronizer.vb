Imports RnD.Common.TimeZone
Imports RnD.BusinessLayer.Interfaces.Model



Namespace GlossarySync
	''' <summary>
	''' aFeedBackProvider is optional and defaults to Nothing, so an implementation of
	''' SynchronizeOnline must run without any progress reporting.
	''' </summary>
	Public Interface IGlossarySynchronizer
		''' <summary>
		''' Synchronizes the glossaty items given in the SyncObjectDTOs from the source DB to the target DB
		''' </summary>
		''' <param name="aSourceDbConnection">The source DB connection in the format <servername>.<databasename></param>
		''' <param name="aTargetDbConnection">The target DB connection in the format <servername>.<databasename></param>
		''' <param name="aTargetUserName">The user name used for synchronization. Will also be the user name in record status information in the target database.</param>
		''' <param name="aSourceUserName">aSourceUserName is optional. If provided, then data will be temropararily replicated to the target database
		''' and a connection binding to the target and source database together with the corresponding source user name will be created in the target DB.
		''' This requires that the target user has master access rights in the target database.
		''' When making entities persistent in the target DB, some attributes will be loaded from the source db
		''' (e.g. infocards and other objects on which the object of interst depends).
		''' aSourceUserName is needed for checking access rights for the source user in the target database.
		''' If not provided, then access rights will not be checked at all and loading of the required
		''' attributes will only work if the changes have already been replicated to the target database.</param>
		Sub SynchronizeOnline(ByVal aSyncObjectDTOs As List(Of SyncObjectDTO), _
			  ByVal aSourceDbConnection As String, ByVal aTargetDbConnection As String, ByVal aTargetUserName As String, _
			  ByVal aTimeZoneId As TimeZoneId, Optional ByVal aSourceUserName As String = Nothing, Optional ByVal aBrowserGuid As System.Guid = Nothing, Optional aFeedBackProvider As ISynchronizationFeedbackProvider = Nothing)

		''' <summary>
		''' Takes the same DTO list, connection pair and time zone as SynchronizeOnline. It uses one
		''' executing user name instead of target and source user names, and returns
		''' SyncObjectResponseDTO results.
		''' </summary>
		Function CheckSynchronisationStatus(ByVal aSyncObjectDTOs As List(Of SyncObjectDTO), ByVal aSourceDbConnection As String, ByVal aTargetDbConnection As String, _
		 ByVal aExecutingUsername As String, ByVal aTimeZoneId As TimeZoneId) As List(Of SyncObjectResponseDTO)

	End Interface


	''' <summary>
	''' This is the workspace variant. It works on SyncObjectFromWorkspaceDTO and takes no time zone
	''' and no feedback provider. SynchronizeWorkspaceObjects also needs a Decimal workspace id.
	''' </summary>
	Public Interface IGlossarySynchronizerForWorkspace

		''' <summary>
		''' Checks the synchronization status of the glossary items given in the SyncObjectDTOs
		''' </summary>
		''' <param name="aSourceDbConnection">The source DB connection in the format <servername>.<databasename></param>
		''' <param name="aTargetDbConnection">The target DB connection in the format <servername>.<databasename></param>
		''' <param name="aExecutingUsername">The executing user name to check access rights.</param>
		Function CheckSynchronisationStatus(ByVal aSyncObjectDTOs As List(Of SyncObjectFromWorkspaceDTO), _
		 ByVal aSourceDbConnection As String, ByVal aTargetDbConnection As String, ByVal aExecutingUsername As String) As List(Of SyncObjectFromWorkspaceResponseDTO)

		''' <summary>
		''' Synchronizes the glossary items given in the SyncObjectDTOs from the source DB to the target DB
		''' </summary>
		''' <param name="aSourceDbConnection">The source DB connection in the format <servername>.<databasename></param>
		''' <param name="aTargetDbConnection">The target DB connection in the format <servername>.<databasename></param>
		''' <param name="aTargetUserName">The user name used for synchronization. Will also be the user name in record status information in the target database.</param>
		''' <param name="aSourceUserName">aSourceUserName is optional. If provided, then data will be temropararily replicated to the target database
		''' and a connection binding to the target and source database together with the corresponding source user name will be created in the target DB.
		''' This requires that the target user has master access rights in the target database.
		''' When making entities persistent in the target DB, some attributes will be loaded from the source db
		''' (e.g. infocards and other objects on which the object of interst depends).
		''' aSourceUserName is needed for checking access rights for the source user in the target database.
		''' If not provided, then access rights will not be checked at all and loading of the required
		''' attributes will only work if the changes have already been replicated to the target database.</param>
		Sub SynchronizeWorkspaceObjects(ByVal aSyncObjectDTOs As List(Of SyncObjectFromWorkspaceDTO), _
		ByVal aWorkspaceId As Decimal, ByVal aSourceDbConnection As String, ByVal aTargetDbConnection As String, ByVal aTargetUserName As String, Optional ByVal aSourceUserName As String = Nothing, Optional ByVal aBrowserGuid As System.Guid = Nothing)
	End Interface

	Public Interface IGlossarySynchronizerSettings
		''' <summary>
		''' The parameter is a connection string, while the synchronizer methods take the
		''' &lt;servername&gt;.&lt;databasename&gt; form. This contract does not fix whether the
		''' returned strings fit those methods.
		''' </summary>
		Function GetTargetDatabases(ByVal aSourceConnectionString As String) As List(Of String)
	End Interface

	''' <summary>
	''' Each SendProgress call carries the connection name, user name and browser GUID along with
	''' the DTO, so a provider can tell calls apart without keeping state of its own.
	''' </summary>
	Public Interface ISynchronizationFeedbackProvider
		Sub SendProgress(ByVal aPercentage As Double, ByVal aSyncObjectDTO As SyncObjectDTO, ByVal aStatus As RnD.Common.Enums.SynchronizationProgressStatus, ByVal aMessage As String _
						 , ByVal aConnectionName As String, ByVal aUserName As String, ByVal aBrowserGuid As System.Guid)
	End Interface
End Namespace
