' Reads chart type records from the session's database context and returns them as queryable DTOs.
' The variants are a filtered, paged list of active headers, a list shaped by OData options, a
' list with attribute links resolved, and a sorted full list. Every method uses the session given
' to the constructor. The attribute variant loads its records into memory first, so its result no
' longer runs against the database.
Imports RnD.BusinessLayer.Interfaces.ChartType
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports System.Web.Http.OData.Query

Namespace ChartType
  Partial Public Class ChartTypes : Inherits Base.BusinessObject : Implements IChartTypes

#Region " Constructors "

    Friend Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
      MyBase.New(aSession)
    End Sub

#End Region

#Region " Read "

    Public Function GetFilteredHeaders(aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of ChartTypeHeaderDTO) Implements IChartTypes.GetFilteredHeaders
      ' A null or empty filter becomes "", and Contains("") matches every row, so no filter
      ' returns all active headers.
      Dim lFilter = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower()
      ' Sorting comes before paging so Skip and Take give stable pages; the text filter compares
      ' the mapped DTO fields in lower case on both sides.
      Return Session.Context.RndvCy.Where(Function(x) x.ACTIVE = NullableBool.True).OrderBy(Function(i) i.SHORT_DESC).ThenBy(Function(i) i.VERSION).Select(Function(au) au).Select(Common.CustomMapper.RndvCy_Dto).Where(Function(x) x.ShortDescription.ToLower().Contains(lFilter) OrElse x.Description.ToLower().Contains(lFilter)).Skip(aSkip).Take(aTake)
    End Function

    Friend Function GetHeaders(aOqo As ODataQueryOptions(Of ChartTypeFullDTO)) As IQueryable(Of ChartTypeFullDTO) Implements IChartTypes.GetHeaders
      Dim lReturn = Session.Context.RndvCy.Select(Common.CustomMapper.RndvCy_FullDto)

      ' Without query options the plain mapped query is returned.
      If aOqo Is Nothing Then
        Return lReturn
      End If

      Return aOqo.ApplyTo(lReturn).AsNoTracking().AsQueryable()
    End Function

    Friend Function GetHeadersAttributes() As IQueryable(Of ChartTypeFullDTO) Implements IChartTypes.GetHeadersAttributes
      Dim lReturn = Session.Context.RndvCy.Include($"{Global.RnD.Common.Utils.GetPropertyName(Of Global.RnD.Model.EF.RndvCy, ICollection(Of Global.RnD.Model.EF.RndvCyAu))(Function(x) x.RndvCyAu)}").Select(Function(lUvcy) lUvcy).ToList()
      For Each lUcy In lReturn
        For Each lUcyAu In lUcy.RndvCyAu
          ' An AU_VERSION of -1 asks for the active attribute record, looked up first among
          ' already loaded entities and then in the database.
          If lUcyAu.AU_VERSION = -1 Then
            'latest version wanted
            Dim lRndvAu = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lUcyAu.AU AndAlso x.ACTIVE = NullableBool.True)
            If lRndvAu Is Nothing Then
              lRndvAu = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lUcyAu.AU AndAlso x.ACTIVE = NullableBool.True)
            End If
            lUcyAu.RndvAu = lRndvAu
          End If
        Next
      Next
      ' Mapping runs in memory over the loaded list.
      Return lReturn.Select(Common.CustomMapper.RndvCy_FullDtoCompiled).AsQueryable()
    End Function

    Friend Function GetChartTypesFull() As IQueryable(Of ChartTypeFullDTO) Implements IChartTypes.GetChartTypesFull
      Return Session.Context.RndvCy.Select(Function(lCy) lCy).Select(Common.CustomMapper.RndvCy_FullDto).OrderBy(Function(ox) ox.ShortDescription).ThenBy(Function(ox) ox.ObjectVersion)
    End Function

#End Region

#Region " Properties "

    Private ReadOnly Property DynamicQueryHelper As Common.DynamicQueryHelper
      Get
        ' Created on first use and reused afterwards.
        If mDynamicQuery Is Nothing Then
          mDynamicQuery = New Common.DynamicQueryHelper(Session)
        End If
        Return mDynamicQuery
      End Get
    End Property

#End Region

  End Class
End Namespace
