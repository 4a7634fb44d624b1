' Keeps the task-type table in step with request classes, where each request class owns two rows
' keyed by its RequestType plus "list" or "create" and described by its Description plus " List"
' or " Creation". MaintainRequestClassTaskTypes matches old and new request classes by
' RequestType, then drops rows for classes that vanished, adds rows for new ones and rewrites
' descriptions for changed ones. All edits go through Session.Context. Other members read the
' whole table back as DTOs or look up a single class's keys.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods


Namespace Task

    Public Class TaskTypes
        Inherits RnD.BusinessLayer.EF.Base.BusinessObject
        Implements ITaskTypes

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Maintainting WorkflowClass Task"

        Friend Sub MaintainRequestClassTaskTypes(oldItems As List(Of RequestClassDTO), newItems As List(Of RequestClassDTO))

            ' The comparer is built for RequestClassDTO, so comparing the two whole lists first
            ' lets an unchanged set return without touching the context.
            Dim objectComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(RequestClassDTO))

            Dim comparisonResult = objectComparer.Compare(oldItems, newItems)

            If comparisonResult.AreEqual Then Exit Sub

            For Each rtcl As RequestClassDTO In oldItems
                ' SingleOrDefault throws when two new items share a RequestType, so RequestType
                ' must be unique within each list; it is the only key used for matching.
                Dim newrtcl = newItems.Select(Function(n) n).Where(Function(n) n.RequestType = rtcl.RequestType).SingleOrDefault
                If newrtcl Is Nothing Then
                    RemoveRequestClassTaskType(rtcl)
                    Continue For
                End If
            Next

            For Each rtcl In newItems
                ' Example: old {A "Alpha"}, new {A "Alpha2", B "Beta"}; B has no old match and
                ' gets rows "Blist" and "Bcreate", while A differs and is updated.
                Dim oldrtcl = oldItems.Select(Function(n) n).Where(Function(n) n.RequestType = rtcl.RequestType).SingleOrDefault
                If oldrtcl Is Nothing Then
                    InsertRequestClassTaskType(rtcl)
                    Continue For
                End If

                ' Only the descriptions can change on update, because the row keys derive from
                ' RequestType, which is the match key and so is equal on both sides.
                Dim comparison = objectComparer.Compare(rtcl, oldrtcl)
                If comparison.Differences.Any Then
                    UpdateRequestClassTaskType(rtcl)
                End If
            Next

        End Sub

        Private Sub ITaskTypes_MaintainRequestClassTaskTypes(oldItems As List(Of RequestClassDTO), newItems As List(Of RequestClassDTO)) Implements ITaskTypes.MaintainRequestClassTaskTypes
            Me.MaintainRequestClassTaskTypes(oldItems, newItems)
        End Sub

        ''' <summary>
        ''' Key suffixes here must match the literals passed by GetRequestClassListTaskType and
        ''' GetRequestClassCreateTaskType, or lookups miss rows this class created.
        ''' </summary>
        Private Function GetListTaskTypeForRequestType(item As RequestClassDTO) As String
            Return item.RequestType & "list"
        End Function

        Private Function GetCreateTaskTypeForRequestType(item As RequestClassDTO) As String
            Return item.RequestType & "create"
        End Function

        Private Function GetListTaskTypeDescriptionForRequestType(item As RequestClassDTO) As String
            Return item.Description & " List"
        End Function

        Private Function GetCreateTaskTypeDescriptionForRequestType(item As RequestClassDTO) As String
            Return item.Description & " Creation"
        End Function

        Friend Sub RemoveRequestClassTaskType(item As RequestClassDTO)

            Dim listTaskType = GetListTaskTypeForRequestType(item)
            Dim createTaskType = GetCreateTaskTypeForRequestType(item)

            ' Remove objects
            Dim tkts = Session.Context.RndvTkTypes.Where(Function(x) x.TK_TP = listTaskType _
                                                              Or x.TK_TP = createTaskType)

            If tkts IsNot Nothing Then
                For Each tkt In tkts
                    ' Removes every row whose key matches either derived key; a class with no rows
                    ' removes nothing.
                    Session.Context.RndvTkTypes.RemoveFast(Session.Context, tkt)
                Next
            End If

        End Sub

        Friend Sub UpdateRequestClassTaskType(item As RequestClassDTO)

            Dim listTaskType = GetListTaskTypeForRequestType(item)
            Dim createTaskType = GetCreateTaskTypeForRequestType(item)

            ' Update objects
            Dim _rndvTkTypes = Session.Context.RndvTkTypes.Where(Function(x) x.TK_TP = listTaskType).SingleOrDefault
            ' A missing row is skipped, not created, so a class lacking its rows stays without
            ' them after an update.
            If _rndvTkTypes IsNot Nothing Then _rndvTkTypes.DESCRIPTION = GetListTaskTypeDescriptionForRequestType(item)

            Dim _rndvTkTypesCreate = Session.Context.RndvTkTypes.Where(Function(x) x.TK_TP = createTaskType).SingleOrDefault
            If _rndvTkTypesCreate IsNot Nothing Then _rndvTkTypesCreate.DESCRIPTION = GetCreateTaskTypeDescriptionForRequestType(item)

        End Sub

        Private Sub InsertRequestClassTaskType(item As RequestClassDTO)

            ' Example: RequestType "X", Description "Widget" gives keys "Xlist" and "Xcreate" with
            ' descriptions "Widget List" and "Widget Creation".
            Dim _ListTaskTypeRequest As New RndvTkTypes With {.TK_TP = GetListTaskTypeForRequestType(item), .DESCRIPTION = GetListTaskTypeDescriptionForRequestType(item)}

            Dim _CreateTaskTypeRequest As New RndvTkTypes With {.TK_TP = GetCreateTaskTypeForRequestType(item), .DESCRIPTION = GetCreateTaskTypeDescriptionForRequestType(item)}

            Session.Context.RndvTkTypes.AddFast(Session.Context, _ListTaskTypeRequest)

            Session.Context.RndvTkTypes.AddFast(Session.Context, _CreateTaskTypeRequest)

        End Sub

#End Region

        Public Function GetAllTaskTypes() As IEnumerable(Of TaskTypeDTO) Implements ITaskTypes.GetAllTaskTypes

            Dim Results = New List(Of TaskTypeDTO)

            ' Every row in the table is returned, including rows not derived from a request class.
            For Each iter As RndvTkTypes In Session.Context.RndvTkTypes

                Dim item = New TaskTypeDTO With {
                        .TaskType = iter.TK_TP,
                        .Description = iter.DESCRIPTION
                    }

                Results.Add(item)

            Next
            Return Results

        End Function

        ''' <summary>
        ''' Returns the stored key only when a matching row exists and Nothing otherwise, so callers
        ''' can use it as an existence check; duplicate keys make SingleOrDefault throw.
        ''' </summary>
        Private Function GetRequestClassTaskType(item As RequestClassDTO, type As String) As String
            Dim requestClassTaskType = (item.RequestType & type)
            Dim _RndvTkTypes = Session.Context.RndvTkTypes.Where(Function(x) x.TK_TP = requestClassTaskType).SingleOrDefault
            Return If(_RndvTkTypes IsNot Nothing, _RndvTkTypes.TK_TP, Nothing)
        End Function

        Public Function GetRequestClassListTaskType(item As RequestClassDTO) As String Implements ITaskTypes.GetRequestClassListTaskType
            Return GetRequestClassTaskType(item, "list")
        End Function

        Public Function GetRequestClassCreateTaskType(item As RequestClassDTO) As String Implements ITaskTypes.GetRequestClassCreateTaskType
            Return GetRequestClassTaskType(item, "create")
        End Function

    End Class

End Namespace
