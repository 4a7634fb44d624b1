' Loads and updates sample records for the business layer. GetAll starts one task per sample
' linked to a request, each calling GetFull under the caller's Windows identity, and blocks until
' all finish. UpdateSample applies changes in a fixed order: standard properties (after an
' authorization check and an object comparison), then attributes, access rights, and the nested
' location type, info card and parameter group collections.
Imports System.Collections.Generic
Imports KellermanSoftware.CompareNetObjects
Imports Microsoft.VisualBasic.CompilerServices
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Attributes
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports System.Collections.Concurrent
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports System.Threading.Tasks
Imports System.Web.UI.WebControls
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports Antlr4.Runtime.Tree.Xpath
Imports RnD.MultiTimezone.NodaTime
Imports RnD.Common.Configuration

Namespace Sample

	''' <summary>
	''' Business object for samples
	''' </summary>
	Partial Public Class Sample
		Inherits BusinessObject
		Implements ISample


        ''' <summary>
        ''' Shadows hides the base class's Log, so this class logs under a logger keyed to its own
        ''' type.
        ''' </summary>
        Private Shared Shadows ReadOnly Log As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="aSession">current session</param>
        Friend Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

        ''' <summary>
        ''' Pobiera rownolegle pelne dane wszystkich probek zlecenia
        ''' </summary>
        ''' <param name="aRequestId">id zlecenia</param>
        Friend Function GetAll(aRequestId As Decimal?) As IEnumerable(Of SampleFullDTO)
            Dim allResults = New List(Of SampleFullDTO)

            Dim lListOfTasks = New List(Of Task(Of SampleFullDTO))

            ' The query is deferred and only runs against the context when the For Each enumerates
            ' it.
            Dim lRequestScIds = From lRndvSc In Session.Context.RndvRqSc Where lRndvSc.RQ = aRequestId Select lRndvSc.SC
            For Each lSc In lRequestScIds
                ' Each sample's GetFull work is started at once on its own task, so samples load
                ' in parallel.
                Dim lTask = GetFullTask(lSc, ConcurrentTaskFactory.GetTaskFactory(100))
                lListOfTasks.Add(lTask)
            Next

            ' A span of -1 milliseconds is the infinite timeout for Task.WaitAll, so the wait has
            ' no time limit.
            Dim lTimeSpanMinFor1ms As TimeSpan = New TimeSpan(0, 0, 0, 0, -1)
            Try
                ' If any task faults, WaitAll throws an AggregateException, which Throw below
                ' rethrows with its stack trace intact.
                Global.System.Threading.Tasks.Task.WaitAll(lListOfTasks.ToArray(), lTimeSpanMinFor1ms)

                ' Results follow the order of the task list, which is the order the query returned
                ' the sample ids.
                allResults.AddRange(lListOfTasks.Select(Function(lTask) lTask.Result))
            Catch ex As Exception
                Throw
            End Try

            Return allResults
        End Function

        Private Function GetFullTask(aSc As Decimal, aTaskFactory As TaskFactory) As Task(Of SampleFullDTO)
            ' With True, GetCurrent returns an identity only when the calling thread is
            ' impersonating. Only then is a token captured, so the pool thread can run GetFull as
            ' that same user. Otherwise GetFull runs under the pool thread's own identity.
            Dim lAccessToken = WindowsIdentity.GetCurrent(True)?.AccessToken
            Dim getter As Func(Of SampleFullDTO) = Function()
                                                       If lAccessToken Is Nothing Then
                                                           Return GetFull(aSc)
                                                       End If
                                                       Return WindowsIdentity.RunImpersonated(lAccessToken, Function() GetFull(aSc))
                                                   End Function
            Return aTaskFactory.StartNew(getter)
        End Function

        ''' <summary>
        ''' Aktualizuje podstawowe dane zadanej probki, jesli roznia sie od poprzedniej wersji
        ''' </summary>
        ''' <param name="aNewSample">probka per model</param>
        ''' <param name="aOldSample">probka per jeszcze entity</param>
        Friend Sub UpdateSampleStandardProperties(aNewSample As SampleFullDTO, aOldSample As SampleFullDTO) Implements ISample.UpdateSampleStandardProperties

            Dim lSample As New SampleStub
            ' The authorizer takes a SampleStub, so the DTO's values are copied into one first.
            Common.CustomMapper.Map(aNewSample, lSample)

            Dim lObjectAuthorization As ObjectAuthorization = Session.Authorizer.GetSampleAuthorization(lSample, aGetFromParent:=False)
            If lObjectAuthorization.IsAuthorized = False Then
                ' The check runs before any comparison, so a refused caller causes no write at
                ' all.
                Throw New BusinessException(lObjectAuthorization.AuthorizationResultMessage)
            End If

            ' The comparer is chosen by type. The full result, not just a flag, goes to
            ' UpdateSampleRecord.
            Dim lComparisonResult As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(SampleFullDTO)).Compare(aNewSample, aOldSample)
            Dim lUpdateNeeded As Boolean = lComparisonResult.Differences.Any
            ' When the two objects have no differences, the record is not touched.
            If lUpdateNeeded Then
                UpdateSampleRecord(aNewSample, lComparisonResult)
            End If


        End Sub

        ''' <summary>
        ''' Aktualizuje podstawowe dane obiektu, dane o atrybutach oraz LocationTypy
        ''' </summary>
        ''' <param name="aNewSample">probka per model</param>
        ''' <param name="aOldSample">probka per jeszcze entity</param>
        Friend Sub UpdateSample(aNewSample As SampleFullDTO, aOldSample As SampleFullDTO) Implements ISample.UpdateSample

            ' A failed authorization throws here and stops the update before attributes, access
            ' rights or nested collections are processed.
            UpdateSampleStandardProperties(aNewSample, aOldSample)

            Attributes.UpdateAttributes(aNewSample, aOldSample)

            AccessRights.UpdateAccessRights(aNewSample, aOldSample)

            ' Each nested collection is updated only when CheckAndSetNestedProperty returns True
            ' and at least one of the two collections is not Nothing.
            If CheckAndSetNestedProperty(aNewSample.LocationTypes, aOldSample.LocationTypes) AndAlso (Not (aNewSample.LocationTypes Is Nothing AndAlso aOldSample.LocationTypes Is Nothing)) Then
                Locations.Update(aNewSample.LocationTypes.ToList, aOldSample.LocationTypes.ToList, aNewSample.ObjectType, aNewSample.ID, -1D)
            End If

            If CheckAndSetNestedProperty(aNewSample.InfoCards, aOldSample.InfoCards) AndAlso (Not (aNewSample.InfoCards Is Nothing AndAlso aOldSample.InfoCards Is Nothing)) Then
                ' The whole new sample is passed along with its ID and both info card lists.
                InfoCards.UpdateInfoCards(aNewSample.InfoCards.ToList(), aOldSample.InfoCards.ToList(), aNewSample.ID, aNewSample)
            End If

            If CheckAndSetNestedProperty(aNewSample.ParameterGroups, aOldSample.ParameterGroups) AndAlso (Not (aNewSample.ParameterGroups Is Nothing AndAlso aOldSample.ParameterGroups Is Nothing)) Then
                'update grup parametrow
                ParameterGroups.Update(aNewSample.ParameterGroups.ToList(), aOldSample.ParameterGroups.ToList())
            End If
        End Sub


    End Class
End Namespace
