' Loads customization DLLs from a folder named by the database setting DYNAMIC_LIBRARY_FOLDER,
' which holds the subfolders Approved, Current and Historic. On a check, approved files are
' compared by name with those in Current. A newer file replaces the current one, which moves to
' Historic, and approved files that are not newer move to Historic as well. The resulting Current
' set is loaded into a shared dictionary keyed by full name. The AppDomain resolve handlers and
' GetTypeByName both read that dictionary, while a shared lock serializes checks and lookups
' across instances.
Imports System.Reflection
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base
Imports LorriVio.Logger
Imports RnD.Common.Utilities
Imports RnD.Model.EF.ExtensionMethods
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Collections.Concurrent

Namespace CustomFunctions
    Public Class AssemblyManager
        Inherits BusinessObject
        Implements IDisposable

        ''' <summary>
        ''' Answers both normal and reflection-only resolve requests from the shared dictionary
        ''' alone. Returning Nothing lets the runtime continue its usual search.
        ''' </summary>
        Private Shared Function ResolveAssembly(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
            Dim result As AssemblyWrapper = Nothing
            If DynamicAssemblies.TryGetValue(args.Name, result) Then
                mLogger.InfoFormat("Assembly '{0}' was found and resolved.", args.Name)
                Return result.Assembly
            Else
                mLogger.InfoFormat("Assembly '{0}' was not found.", args.Name)
                Return Nothing
            End If
        End Function

        Shared Sub New()

            sLocker = New Object
            DynamicAssemblies = New ConcurrentDictionary(Of String, AssemblyWrapper)()

        End Sub

        ''' <summary>
        ''' The constructor fails with BusinessException when the folder setting resolves to an
        ''' empty string. Each instance adds its own subscription to both resolve events, and
        ''' Dispose removes one of each.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)

            TryBuildFolderInfrastructure()

            If String.IsNullOrEmpty(mDynamicFolder) Then
                Throw New BusinessException(String.Format(GetTranslatedException("SettingsFailed"), _
                                                          mDatabaseDynamicLibrarySettingName))
            End If

            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf AssemblyManager.ResolveAssembly
            AddHandler AppDomain.CurrentDomain.ReflectionOnlyAssemblyResolve, AddressOf AssemblyManager.ResolveAssembly
        End Sub

        ''' <summary>
        ''' Returns True whenever a check was due, even when mIsLoading skipped the actual reload,
        ''' so True does not mean anything was loaded.
        ''' </summary>
        Friend Function CheckForNewAssemblies() As Boolean

            Dim result = False
            SyncLock sLocker

                Dim lCurrentDate = DateTimeOffset.UtcNow
                ' A check is due when more than 5000 ms have passed, when nothing is loaded yet,
                ' or when Approved contains any DLL. For example, 3 seconds after the last check
                ' with a DLL waiting in Approved, the check still runs. mLastCheckDate starts ten
                ' years back, so the first call always passes the time test.
                If lCurrentDate.Subtract(mLastCheckDate).TotalMilliseconds > 5000 OrElse DynamicAssemblies.Count = 0 OrElse
                   Directory.GetFiles(mApprovedFolder, "*.dll").Length > 0 Then

                    result = True
                    If Not mIsLoading Then
                        mLastCheckDate = DateTimeOffset.UtcNow

                        mIsLoading = True
                        Try

                        Dim lAssembliesToLoad As List(Of AssemblyWrapper) = New List(Of AssemblyWrapper)

                        Dim lSuccessfulAssemblies = PrepareAssemblies()

                        For Each lNewAssembly In lSuccessfulAssemblies
                            Dim lOldAssembly As AssemblyWrapper = Nothing

                            ' PrepareAssemblies returns the whole Current set, so an entry already
                            ' loaded with the same or a later CreatedOn is skipped here and not
                            ' loaded again.
                            If DynamicAssemblies.TryGetValue(lNewAssembly.FullName, lOldAssembly) Then
                                If lOldAssembly.CreatedOn < lNewAssembly.CreatedOn Then
                                    ' The old entry is removed from the dictionary first, so the
                                    ' TryAdd below can succeed under the same full name.
                                    RemoveAssembly(lOldAssembly)
                                    lAssembliesToLoad.Add(lNewAssembly)
                                    mChangesLogger.InfoFormat(
                                        "A new version of the customization library '{0}' (version: {1}, creation date: {2}) was found in directory {3}.",
                                        lNewAssembly.Name, lNewAssembly.Version, lNewAssembly.CreatedOn, mCurrentFolder
                                    )
                                End If
                            Else
                                lAssembliesToLoad.Add(lNewAssembly)
                                mChangesLogger.InfoFormat(
                                    "Customization library '{0}' (version: {1}, creation date: {2}) was found in directory {3}.",
                                    lNewAssembly.Name, lNewAssembly.Version, lNewAssembly.CreatedOn, mCurrentFolder
                                    )
                            End If
                        Next

                        ' Loading happens only after all comparisons are done. One failing Load
                        ' stops the rest, but the Finally still clears mIsLoading.
                        For Each lAssemblyToLoad In lAssembliesToLoad
                            lAssemblyToLoad.Load()

                            DynamicAssemblies.TryAdd(lAssemblyToLoad.FullName, lAssemblyToLoad)

                            mChangesLogger.InfoFormat(
                                "Customization library '{0}' (version: {1}, creation date: {2}, full name: {3}) was loaded from directory {4}.",
                                lAssemblyToLoad.Name, lAssemblyToLoad.Version, lAssemblyToLoad.CreatedOn,
                                lAssemblyToLoad.Assembly.FullName, mCurrentFolder
                                )
                        Next
                        Finally
                            mIsLoading = False
                        End Try
                    End If
                End If
            End SyncLock

            Return result
        End Function

        ''' <summary>
        ''' Returns the first match found while enumerating the dictionary, or Nothing if no loaded
        ''' assembly knows the name. ConcurrentDictionary does not define an enumeration order, so
        ''' it is not fixed which assembly wins when two define the same type.
        ''' </summary>
        Friend Function GetTypeByName(ByVal aTypeName As String) As Type

            Dim returnType As Type = Nothing

            SyncLock sLocker
            For Each lAssembly In DynamicAssemblies.Values
                returnType = lAssembly.GetTypeByName(aTypeName)

                If returnType IsNot Nothing Then
                    Return returnType
                End If
            Next
            End SyncLock

            Return returnType
        End Function


        ''' <summary>
        ''' TryRemove writes the removed wrapper back into aAssembly, and that wrapper's Assembly
        ''' reference is then cleared.
        ''' </summary>
        Private Sub RemoveAssembly(ByVal aAssembly As AssemblyWrapper)

            DynamicAssemblies.TryRemove(aAssembly.FullName, aAssembly)
            aAssembly.Assembly = Nothing
        End Sub

        ''' <summary>
        ''' Reads the folder from the RndvSystem setting and expands environment variables in it. A
        ''' missing setting row throws BusinessException; a present but empty value returns an empty
        ''' string.
        ''' </summary>
        Private Function GetDynamicLibraryFolder() As String

            Dim lDynamicLibFile = DirectCast(Session.Context.RndvSystem.FindFast(Session.Context, mDatabaseDynamicLibrarySettingName),  _
                                        RndvSystem)

            Dim lResult = ""
            If lDynamicLibFile IsNot Nothing Then

                lResult = lDynamicLibFile.SETTING_VALUE
            Else
                Throw (New BusinessException(String.Format(GetTranslatedException("NoDynamicLibraries"),  _
                                    GetType(RndvSystem).Name)))
            End If

            Return PathResolver.ResolveEnvironmentVariables(lResult)
        End Function

        ''' <summary>
        ''' Pairs each DLL with the PDB whose path matches once the three-letter extension is
        ''' dropped, ignoring case. For example, "Lib.dll" and "Lib.PDB" both reduce to "Lib." and
        ''' so form a pair. A DLL without a match gets Nothing as its PDB.
        ''' </summary>
        Private Function GetAssemblies(ByVal aFolder As String) As List(Of AssemblyWrapper)

            Dim dllFiles = Directory.GetFiles(aFolder, "*.dll").ToList()
            Dim pdbFiles = Directory.GetFiles(aFolder, "*.pdb").ToList()

            Dim lResult As List(Of AssemblyWrapper) = New List(Of AssemblyWrapper)

            For Each dllFile In dllFiles
                Dim lDllFileLocal = dllFile
                Dim pdbFile = pdbFiles.FirstOrDefault(Function(x) lDllFileLocal.Remove(lDllFileLocal.Length - 3).Equals(
                                                          x.Remove(x.Length - 3), StringComparison.InvariantCultureIgnoreCase)
                                                     )

                ' Removing the matched PDB stops a later DLL from claiming it as well; removing
                ' Nothing leaves the list unchanged.
                pdbFiles.Remove(pdbFile)

                lResult.Add(New AssemblyWrapper(lDllFileLocal, pdbFile, mLogger))
            Next

            Return lResult
        End Function

        Private Sub TryBuildFolderInfrastructure()
            mLogger.InfoFormat("Assembly manager tries to build folder infrastructure!")

            ' The folder is read from the database only when it is not already set, and an empty
            ' result stops here before any paths are built.
            If String.IsNullOrEmpty(mDynamicFolder) Then mDynamicFolder = GetDynamicLibraryFolder()
            If String.IsNullOrEmpty(mDynamicFolder) Then Return

            Dim dir = New DirectoryInfo(mDynamicFolder)
            mApprovedFolder = IO.Path.Combine(dir.FullName, "Approved")
            mCurrentFolder = IO.Path.Combine(dir.FullName, "Current")
            mHistoricFolder = IO.Path.Combine(dir.FullName, "Historic")

            If Not Directory.Exists(mApprovedFolder) Then
                Directory.CreateDirectory(mApprovedFolder)
            End If
            mLogger.InfoFormat("Created folder '{0}'.", mApprovedFolder)

            If Not Directory.Exists(mCurrentFolder) Then
                Directory.CreateDirectory(mCurrentFolder)
            End If
            mLogger.InfoFormat("Created folder '{0}'.", mCurrentFolder)

            If Not Directory.Exists(mHistoricFolder) Then
                Directory.CreateDirectory(mHistoricFolder)
            End If
            mLogger.InfoFormat("Created folder '{0}'.", mHistoricFolder)
        End Sub


        ''' <summary>
        ''' Promotes approved files into Current and returns every assembly now in Current, both
        ''' changed and unchanged ones.
        ''' </summary>
        Private Function PrepareAssemblies() As List(Of AssemblyWrapper)

            Dim lApprovedAssemblys = GetAssemblies(mApprovedFolder)

            Try
            If lApprovedAssemblys.Any() Then
                ' Approved is listed again once the named lock is held, so the moves work on the
                ' files present at that point and not on the earlier listing.
                Session.AcquireNamedLock(mDatabaseDynamicLibrarySettingName, False)

                lApprovedAssemblys = GetAssemblies(mApprovedFolder)
            End If

            Dim lCurrentAssemblies = GetAssemblies(mCurrentFolder)

            Dim lUpdatedAssemblies = New List(Of AssemblyWrapper)

            For Each lNewAssembly In lApprovedAssemblys
                Dim lNewAssemblyLocal = lNewAssembly
                Dim lBuildInAssembly = lCurrentAssemblies.FirstOrDefault(Function(x) x.Name = lNewAssemblyLocal.Name)

                ' Files are matched by Name. With an approved "Lib" whose CreatedOn is later than
                ' the current "Lib", the current one moves to Historic and the approved one is
                ' renamed with its date and moves to Current. An approved file with the same or an
                ' earlier date falls through to the Historic move below.
                If lBuildInAssembly Is Nothing OrElse lNewAssembly.CreatedOn > lBuildInAssembly.CreatedOn Then
                    If lBuildInAssembly IsNot Nothing Then
                        lCurrentAssemblies.Remove(lBuildInAssembly)
                        lBuildInAssembly.MoveFile(mHistoricFolder)
                    End If

                    lNewAssembly.SetDateInFileName()
                    lNewAssembly.MoveFile(mCurrentFolder)
                    lCurrentAssemblies.Add(lNewAssembly)

                    lUpdatedAssemblies.Add(lNewAssembly)
                End If
            Next

            For Each lUpdatedAssembly In lUpdatedAssemblies
                lApprovedAssemblys.Remove(lUpdatedAssembly)
            Next

            ' After promotions are removed from the list, every remaining approved file is also
            ' dated and moved to Historic, which leaves Approved empty of DLLs.
            For Each lAssemblyToMove In lApprovedAssemblys
                lAssemblyToMove.SetDateInFileName()
                lAssemblyToMove.MoveFile(mHistoricFolder)
            Next

            Return lCurrentAssemblies
            Finally
                ' The named lock is released on every exit from the Try, including when an
                ' exception is thrown during a file move.
                Session.ReleaseNamedLock(mDatabaseDynamicLibrarySettingName)
            End Try
        End Function


        ''' <summary>
        ''' Removes one subscription of the shared handler from each event. Because each constructor
        ''' adds its own subscriptions, the handler stays attached while any instance that has not
        ''' been disposed still exists.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf AssemblyManager.ResolveAssembly
            RemoveHandler AppDomain.CurrentDomain.ReflectionOnlyAssemblyResolve, AddressOf AssemblyManager.ResolveAssembly
        End Sub

        ''' <summary>
        ''' This shared lock guards CheckForNewAssemblies and GetTypeByName across all instances.
        ''' </summary>
        Private Shared sLocker As Object
        Private Shared ReadOnly mLogger As ILog = LogManager.GetLogger(GetType(AssemblyManager))
        Private Shared ReadOnly mChangesLogger As ILog = LogManager.GetLogger("CustomLibsChanges")
        Private Shared mLastCheckDate As DateTimeOffset = DateTimeOffset.UtcNow.AddYears(-10)
        ''' <summary>
        ''' This flag is per instance, while the dictionary and mLastCheckDate are shared by all
        ''' instances.
        ''' </summary>
        Private mIsLoading As Boolean = False
        Private mApprovedFolder As String = String.Empty
        Private mCurrentFolder As String = String.Empty
        Private mHistoricFolder As String = String.Empty
        Private mDynamicFolder As String = String.Empty
        ''' <summary>
        ''' Maps an assembly full name to its wrapper. Resolution, type lookup and the reload check
        ''' all read or change this one shared map.
        ''' </summary>
        Friend Shared DynamicAssemblies As ConcurrentDictionary(Of String, AssemblyWrapper)
        ''' <summary>
        ''' The system setting (RndvSystem) that holds the folder of the customer libraries.
        ''' </summary>
        Friend Const mDatabaseDynamicLibrarySettingName As String = "DYNAMIC_LIBRARY_FOLDER"

    End Class
End Namespace
