' Reads task definition headers from the Entity Framework context and projects them into
' TaskDefinitionHeaderDTO. The two GetHeader overloads each fetch a single header, one by task
' type and ID and the other by ID and version. Both throw a BusinessException with a translated
' message when no row matches. GetTasks returns a deferred query over tasks whose US is Nothing,
' optionally narrowed by OData query options. A private helper checks a task type's two-character
' prefix against the RT_CL values.
Imports AutoMapper.QueryableExtensions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports System.Data.Entity
Imports System.Web.Http.OData.Query
Imports RnD.Common.Extensions.ExpressionExtensions
Imports RnD.Model.EF
Imports System.Linq.Expressions

Namespace Task

    Partial Public Class TaskDefinition
        Inherits BusinessObject
        Implements ITaskDefinition

        ''' <summary>
        ''' Returns True when the first two characters of aTaskType equal any RT_CL value, for
        ''' example "rqSample" gives "RQ". All RT_CL values are loaded into memory first. A task
        ''' type shorter than two characters makes Substring throw.
        ''' </summary>
        Private Function TaskTypeOfTypeRqClass(aTaskType As String) As Boolean
            Dim res As Boolean = False

            Dim lCats = Session.Context.RndvRtCl.Select(Function(x) x.RT_CL).ToList

            Dim prefix = aTaskType.Substring(0, 2)

            ' Only an exact lowercase "rq" is uppercased; other prefixes such as "Rq" are compared
            ' unchanged and case-sensitively.
            If prefix = "rq" Then
                prefix = prefix.ToUpper
            End If

            For Each item In lCats
                If prefix = item Then
                    res = True
                End If
            Next

            Return res
        End Function


        Public Function GetHeader(aTaskType As String, aTaskID As Decimal) As TaskDefinitionHeaderDTO Implements ITaskDefinition.GetHeader

            Dim res As TaskDefinitionHeaderDTO = Nothing

            Dim lTaskType = aTaskType
            Dim lTaskID = aTaskID

            ' "selectDialog" tasks come from RndvTk and must be active; every other type comes
            ' from RndvMyTkList with no active filter and also fills IsPersonalTask.
            If lTaskType = "selectDialog" Then
                res = Session.Context.RndvTk.
                    Where(Function(i) i.TK_TP = lTaskType And i.TK = lTaskID And i.ACTIVE = NullableBool.True).
                    Select(Function(item) New TaskDefinitionHeaderDTO With {
                        .TaskType = item.TK_TP,
                .ID = item.TK,
                .ObjectVersion = item.VERSION,
                .Description = item.DESCRIPTION,
                .ShortDescription = item.SHORT_DESC,
                .SqlValue = item.SQLTEXT}).FirstOrDefault()
            Else
                res = Session.Context.RndvMyTkList.
                    Where(Function(i) i.TK_TP = lTaskType And i.TK = lTaskID).
                    Select(Function(item) New TaskDefinitionHeaderDTO With {
                        .TaskType = item.TK_TP,
                .ID = item.TK,
                .ObjectVersion = item.VERSION,
                .Description = item.DESCRIPTION,
                .ShortDescription = item.SHORT_DESC,
                .SqlValue = item.SQLTEXT,
                .IsPersonalTask = item.IS_PERSONAL_TASK}).FirstOrDefault
            End If
            ' FirstOrDefault yields Nothing when no row matches, which is turned into a business
            ' exception here.
            If res Is Nothing Then
                Throw New BusinessException(GetTranslatedException("TaskTypeNotFound"))
            End If
            Return res
        End Function

        Public Function GetHeader(aTaskId As Decimal, aTaskVersion As Decimal) As TaskDefinitionHeaderDTO Implements ITaskDefinition.GetHeader
            Dim lTaskId = aTaskId
            Dim lTaskVersion = aTaskVersion


            ' The shared RndvTk_HeaderDto mapping expression is passed to Select, so the
            ' projection runs inside the database query.
            Dim res = Session.Context.RndvTk.
                Where(Function(i) i.VERSION = lTaskVersion And i.TK = lTaskId).
                Select(Of TaskDefinitionHeaderDTO)(CustomMapper.RndvTk_HeaderDto).FirstOrDefault

            If res Is Nothing Then
                Throw New BusinessException(GetTranslatedException("TaskTypeNotFound"))
            End If
            Return res
        End Function

        Friend Function GetTasks(aOqo As ODataQueryOptions(Of TaskDefinitionHeaderDTO)) As IQueryable(Of TaskDefinitionHeaderDTO) Implements ITaskDefinition.GetTasks
            Dim res As IQueryable(Of TaskDefinitionHeaderDTO)

            Dim qry = Session.Context.RndvTk _
                .Where(Function(x) x.US Is Nothing) _
                .Select(Of TaskDefinitionHeaderDTO)(CustomMapper.RndvTk_HeaderDto)

            If aOqo Is Nothing Then
                res = qry
            Else
                ' ApplyTo returns a non-generic IQueryable, so the result is cast back; it stays
                ' deferred until the caller enumerates it.
                qry = CType(aOqo.ApplyTo(qry).AsNoTracking.AsQueryable, IQueryable(Of TaskDefinitionHeaderDTO))
                res = qry.AsQueryable
            End If

            Return res
        End Function
    End Class
End Namespace
