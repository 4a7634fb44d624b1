' Exposes well-type records as WellTypeDTO queries that callers can shape with OData query
' options, using the entity context held by the session. The two methods differ only in that the
' filtered variant sorts by Description before any options are applied.
Imports System.Data.Entity
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.PlateType
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace PlateType
    Public Class WellTypes
        Inherits SessionObject
        Implements IWellTypes

        Public Sub New(ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function GetHeaders(aOqo As ODataQueryOptions(Of WellTypeDTO)) As IQueryable(Of WellTypeDTO) Implements IWellTypes.GetHeaders
            ' The projection only builds a deferred query, so the database is not read until the
            ' caller enumerates the result.
            Dim lItems = Session.Context.RndvWellType.Select(CustomMapper.RndvWellType_Dto)
            If aOqo Is Nothing Then
                Return lItems
            Else
                ' AsNoTracking is applied only on this path, after the caller's OData options have
                ' been applied.
                Return aOqo.ApplyTo(lItems).AsNoTracking().AsQueryable()
            End If
        End Function

        Public Function GetFilteredHeaders(aOqo As ODataQueryOptions(Of WellTypeDTO)) As IQueryable(Of WellTypeDTO) Implements IWellTypes.GetFilteredHeaders
            ' Results come back ordered by Description when no options are passed.
            Dim lItems = Session.Context.RndvWellType.Select(CustomMapper.RndvWellType_Dto).OrderBy(Function(x) x.Description)
            If aOqo Is Nothing Then
                Return lItems
            Else
                Return aOqo.ApplyTo(lItems).AsNoTracking().AsQueryable()
            End If
        End Function
    End Class
End Namespace
