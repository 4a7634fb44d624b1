' Supplies and runs the custom action bar buttons for the session's current task.
' GetCustomActionBarButtons first asks ShouldHaveActionBarButtons whether the task type qualifies.
' It then turns each resolved ICustomActionBarButton into a metadata DTO tagged with its short
' description. ExecuteActionBarCustomFunction later receives that short description, resolves the
' same custom function, converts the supplied DTOs into customization objects with info-card
' change tracking switched on, and runs it. The request-type-class task types are read from the
' database at most once per instance and kept in RequestTypeClassTasks.
Imports RnD.BusinessLayer.Interfaces.ActionBar
Imports RnD.Common.Model.ActionBarButtons
Imports RnD.BusinessLayer.Interfaces.Versioning
Imports RnD.CustomFunctionTypes
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.ApplicationCultures
Imports RnD.Common.Interfaces
Imports RnD.Model.BaseTypes
Imports RnD.Attributes
Imports System.Reflection

Namespace ActionBar

    Public Class ActionBar
        Inherits Base.BusinessObject

        Implements IActionBar

        Private Shared Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(ActionBar))

        ''' <summary>
        ''' Task types that always qualify for buttons; they are checked before the database-derived
        ''' request-type-class tasks, with case-sensitive List.Contains.
        ''' </summary>
        Private Shared TaskTypesWithButtons As List(Of String) = New List(Of String) From {
                "sclist",
                "rqlist",
                "wslist",
                "melist",
                "speclist",
                "specapproval",
                "pllist"
            }

        ''' <summary>
        ''' Filled lazily by IsRequestTypeClassTask and then reused for the life of this instance,
        ''' so request types added afterwards are not seen by it.
        ''' </summary>
        Private RequestTypeClassTasks As List(Of String) = Nothing

        Friend Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))

            MyBase.New(aSession)

        End Sub

        ''' <summary>
        ''' Returns an empty list, not Nothing, when the task type does not qualify. A custom
        ''' function is skipped with an error log when its metadata is Nothing or its attribute has
        ''' no short description, so the result can hold fewer entries than there are custom
        ''' functions.
        ''' </summary>
        Friend Function GetCustomActionBarButtons() As List(Of BusinessLayer.Interfaces.Model.ActionBarButtonMetadataDTO) Implements IActionBar.GetCustomActionBarButtons

            If Not ShouldHaveActionBarButtons() Then
                Return New List(Of BusinessLayer.Interfaces.Model.ActionBarButtonMetadataDTO)
            End If
            Dim lResult As List(Of BusinessLayer.Interfaces.Model.ActionBarButtonMetadataDTO) = New List(Of BusinessLayer.Interfaces.Model.ActionBarButtonMetadataDTO)
            Dim lCustomFunctions As List(Of ICustomActionBarButton) = CustomFunctionResolver.GetCustomFunctions(Of ICustomActionBarButton)()
            For Each lCustomFunction As ICustomActionBarButton In lCustomFunctions
                Dim lActionBarButton As BusinessLayer.Interfaces.Model.ActionBarButtonMetadataDTO = New BusinessLayer.Interfaces.Model.ActionBarButtonMetadataDTO
                Dim lMeta As ActionBarButtonMetadata = lCustomFunction.GetActionBarButtonMetadata()
                ' Single throws unless the type carries exactly one CustomFunctionAttribute, and
                ' that exception is not caught here.
                Dim lCustomFunctionAttribute As CustomFunctionAttribute = lCustomFunction.GetType().GetCustomAttributes().OfType(Of CustomFunctionAttribute).Single
                If lMeta Is Nothing Then
                    Log.Error($"Custom function '{ lCustomFunctionAttribute.CustomFunctionShortDescription}' does not return a valid action bar button metadata!")
                    Continue For
                End If
                If String.IsNullOrEmpty(lCustomFunctionAttribute.CustomFunctionShortDescription) Then
                    Log.Error($"Custom function does not have a short description identifier!")
                    Continue For
                End If
                Common.CustomMapper.Map(lMeta, lActionBarButton)
                ' Set after mapping so each button carries the identifier that
                ' ExecuteActionBarCustomFunction resolves the custom function by.
                lActionBarButton.CustomFunction = lCustomFunctionAttribute.CustomFunctionShortDescription
                lResult.Add(lActionBarButton)
            Next

            Return lResult

        End Function

        ''' <summary>
        ''' Null DTOs are logged and skipped, and DTOs with no customization object are dropped
        ''' silently. The rest are passed to the custom function in input order. aDTOs itself must
        ''' not be Nothing, since For Each over Nothing throws.
        ''' </summary>
        Public Function ExecuteActionBarCustomFunction(aCustomFunctionShortDescription As String, aDTOs As List(Of IBaseDTO)) As ActionBarButtonResult Implements IActionBar.ExecuteActionBarCustomFunction

            If String.IsNullOrEmpty(aCustomFunctionShortDescription) Then
                Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("NoIdentifierSpecified"))
            End If

            Dim lCustomFunction As ICustomActionBarButton = CustomFunctionResolver.GetCustomFunction(Of ICustomActionBarButton)(aCustomFunctionShortDescription)

            If lCustomFunction Is Nothing Then
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionShortDescription))
            End If

            Dim lObjects As List(Of Global.RnD.Model.ICustomizationObject) = New List(Of Global.RnD.Model.ICustomizationObject)

            For Each lDTO As IBaseDTO In aDTOs
                If lDTO Is Nothing Then
                    Log.Warn($"There was one null DTO in the received entities while invoking '{aCustomFunctionShortDescription}' custom actionbar button!")
                Else
                    Dim lObject As Global.RnD.Model.ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lDTO)
                    If lObject IsNot Nothing Then
                        ' TryCast yields Nothing for objects without info cards, and
                        ' EnableChangeTrackingForInfoCards ignores that.
                        Dim lIHasInfoCards = TryCast(lObject, IHasInfoCards)
                        EnableChangeTrackingForInfoCards(lIHasInfoCards)
                        lObjects.Add(lObject)
                    End If
                End If
            Next

            Dim lResult As ActionBarButtonResult = Nothing

            ' Any exception from Execute is logged with its details and replaced by a
            ' BusinessException carrying only the translated message and the identifier. The
            ' stopwatch scope times only the execution, not the DTO conversion above.
            Try
                Using lStopwatch As New CustomCodeStopwatchScope(Session, lCustomFunction)
                    lResult = lCustomFunction.Execute(lObjects)
                End Using
            Catch ex As Exception
                Log.Error(String.Format("Custom function '{0}' invocation failed!", aCustomFunctionShortDescription), ex)
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), aCustomFunctionShortDescription))
            End Try

            Return lResult

        End Function

        ''' <summary>
        ''' Info cards that do not implement IHasChangeTracking are skipped together with their
        ''' fields; for the rest, both the card and each of its fields get tracking enabled.
        ''' </summary>
        Private Sub EnableChangeTrackingForInfoCards(lIHasInfoCards As IHasInfoCards)
            If lIHasInfoCards IsNot Nothing Then
                For Each lInfoCard In lIHasInfoCards.InfoCards
                    Dim ltracked = TryCast(lInfoCard, Global.RnD.Model.BaseTypes.IHasChangeTracking)
                    If ltracked IsNot Nothing Then
                        EnableChangeTracking(ltracked)
                        EnableChangeTrackingForInfoFields(lInfoCard.InfoFields)
                    End If
                Next lInfoCard
            End If
        End Sub

        Private Sub EnableChangeTracking(lObject As IHasChangeTracking)

            lObject.ChangeTrackingEnabled = True
            lObject.DataLayerSyncronizationEnabled = True

        End Sub

        Private Sub EnableChangeTrackingForInfoFields(lInfoFields As IReadOnlyCollection(Of Global.RnD.Model.IInfoField))

            ' Cast throws InvalidCastException for a non-null field that does not implement
            ' IHasChangeTracking; null fields pass the cast and are skipped by the check below.
            For Each lInfoField As IHasChangeTracking In lInfoFields.Cast(Of IHasChangeTracking)()
                If lInfoField IsNot Nothing Then
                    EnableChangeTracking(lInfoField)
                End If
            Next lInfoField

        End Sub

        Private Function IsRequestTypeClassTask(tasktype As String) As Boolean
            If RequestTypeClassTasks Is Nothing Then
                RequestTypeClassTasks = GetOpenRequestTypeClassTasks()
            End If

            Return RequestTypeClassTasks.Contains(tasktype)
        End Function

        Private Function GetOpenRequestTypeClassTasks() As List(Of String)
            ' Loads every RndvRtCl row before projecting, so the string is built in memory; a row
            ' whose RT_CL is "ab" yields the task type "ablist".
            Return Session.Context.RndvRtCl.ToList().Select(Of String)(Function(X) $"{X.RT_CL}list").ToList()
        End Function

        ''' <summary>
        ''' Throws when the session has no task. Because of AndAlso, the database lookup runs only
        ''' for task types outside TaskTypesWithButtons: "sclist" returns True at once, while any
        ''' other type returns True only if it equals a request-type-class name followed by "list".
        ''' </summary>
        Private Function ShouldHaveActionBarButtons() As Boolean
            If Session.Task Is Nothing Then
                Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("NoTaskCurrentSession"))
            End If
            Dim lTasktype = Session.Task.TaskType
            If (Not TaskTypesWithButtons.Contains(lTasktype)) AndAlso (Not IsRequestTypeClassTask(lTasktype)) Then
                Return False
            End If
            Return True
        End Function

    End Class

End Namespace
