' Exposes event templates as a query of full DTOs, projected from the entity set by
' CustomMapper.RndvEt_FullDto, with OData query options applied when they are given. A helper for
' dynamic queries is created on first use and then reused.
Imports System.Data.Entity
Imports System.Diagnostics.CodeAnalysis
Imports PostSharp.Patterns.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventTemplate
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common
Imports RnD.BusinessLayer.EF.EventTemplate
Imports RnD.Common.Enums

Partial Public Class EventTemplates
    Inherits Base.BusinessObject
    Implements IEventTemplates

#Region "Constructor"

    <IntentionallyExposedAttribute()>
    Friend Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

#End Region


#Region "GetHeaders"


    ''' <summary>
    ''' Creates query for eventtemplates as 
    ''' defined in front end model
    ''' </summary>
    ''' <param name="aOqo"></param>
    Public Overloads Function GetHeaders(ByVal aOqo As ODataQueryOptions(Of EventTemplateFullDTO)) As IQueryable(Of EventTemplateFullDTO) Implements IEventTemplates.GetHeaders

        ' The projection stays an IQueryable, so it can be translated to SQL, and nothing runs
        ' until the caller enumerates it.
        Dim lQuery = Session.Context.RndvEt.Select(CustomMapper.RndvEt_FullDto)
        Dim lQueryWithOqo As IQueryable(Of EventTemplateFullDTO)

        If aOqo Is Nothing Then

            lQueryWithOqo = lQuery

        Else

            ' ApplyTo returns a non-generic IQueryable, so it is cast back to the DTO element
            ' type. AsNoTracking keeps the results out of the context's change tracking.
            lQueryWithOqo = DirectCast(aOqo.ApplyTo(lQuery).AsNoTracking.AsQueryable(), IQueryable(Of EventTemplateFullDTO))

        End If

        Return lQueryWithOqo

    End Function


#End Region

#Region "Properties"

    Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
        Get
            ' The helper is built from the current Session on first read and kept in mDynamicQuery
            ' for later reads.
            If (mDynamicQuery Is Nothing) Then

                mDynamicQuery = New DynamicQueryHelper(Session)

            End If

            Return mDynamicQuery
        End Get
    End Property
#End Region

End Class
