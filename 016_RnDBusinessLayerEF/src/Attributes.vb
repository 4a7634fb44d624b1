' Exposes attribute headers from the RndvAu view as AttributeDTO queries, each projected through
' CustomMapper.RndvAu_Dto so all public readers see the same shape. Reads either take OData query
' options, go through a DynamicQueryHelper built from the same session, or apply fixed active-only
' filtering and paging. TryPopulateDescriptions fills missing text on DTOs that were built without
' it, checking already loaded entities before querying the database.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class Attributes : Inherits SessionObject : Implements IAttributes

    ''' <summary>
    ''' The session supplies the context that every query in this class reads from.
    ''' </summary>
    Friend Sub New(ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' The helper is built on first use and then reused for the life of this object.
    ''' </summary>
    Private ReadOnly Property DynamicQueryHelper As Common.DynamicQueryHelper
        Get
            ' Only the filter-based GetHeaders overload calls this, so queries that never use it
            ' never build a helper.
            If (mDynamicQuery Is Nothing) Then mDynamicQuery = New Common.DynamicQueryHelper(Session)
            Return mDynamicQuery
        End Get
    End Property

    Public Function GetHeaders(ByVal aOqo As ODataQueryOptions(Of AttributeDTO)) As IQueryable(Of AttributeDTO) Implements IAttributes.GetHeaders
        ' first get the model with all of the table enums tranformed to their string values
        Dim lAttributes = Session.Context.RndvAu.Select(CustomMapper.RndvAu_Dto)
        ' With no options the projection is returned as is; otherwise the options filter, sort and
        ' page it, and the result is not tracked by the context.
        Return If(aOqo Is Nothing, lAttributes, aOqo.ApplyTo(lAttributes).AsNoTracking.AsQueryable)
    End Function

    Public Function GetHeaders(ByVal aTaskFilters As System.Collections.Generic.List(Of Global.RnD.BusinessLayer.Interfaces.Model.TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, Optional ByVal aIncludeCount As Boolean = False) As ODataWrapper(Of Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO) Implements IAttributes.GetHeaders
        Dim lMapper = CustomMapper.RndvAu_Dto
        ' Filtering, ordering, skip, take and the optional count are all handled by the helper,
        ' which maps RndvAu rows through the same mapper.
        Return DynamicQueryHelper.GetHeaders(Of RnD.Model.EF.RndvAu, AttributeDTO)(aTaskFilters, lMapper, aOrderBy, aSkip, aTake, Nothing, aIncludeCount)
    End Function

   Public Function GetActiveHeaders() As IQueryable(Of AttributeDTO) Implements IAttributes.GetActiveHeaders
      Dim lAttributes = Session.Context.RndvAu.Select(CustomMapper.RndvAu_Dto)
      ' The Active test and the sort use the projected DTO properties, not the entity columns.
      Return lAttributes.Where(Function(x) x.Active = NullableBool.True).OrderBy(Function(x) x.ShortDescription)
   End Function

   Public Function GetFilteredHeaders(ByVal aFilter As String, ByVal aSkip As Integer, ByVal aTake As Integer) As IQueryable(Of Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO) Implements IAttributes.GetFilteredHeaders
      ' A null or empty filter becomes "", and Contains("") is true for any string, so every
      ' active row then matches.
      Dim lSearchValue = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower
      ' Rows are sorted by short description and then version before projection, which keeps
      ' paging stable.
      Dim lItems = (From au In Session.Context.RndvAu
                    Where au.ACTIVE = NullableBool.True
                    Order By au.SHORT_DESC, au.VERSION
                    Select au).Select(CustomMapper.RndvAu_Dto)
      ' Both sides are lowered, so matching ignores case; with skip 10 and take 5 this returns
      ' matches 11 to 15.
      Return (From i In lItems
              Where i.ShortDescription.ToLower.Contains(lSearchValue) OrElse
                 i.Description.ToLower.Contains(lSearchValue)).Skip(aSkip).Take(aTake)
   End Function
   Friend Function GetHeadersForTaskKeys() As IQueryable(Of Global.RnD.BusinessLayer.Interfaces.Model.AttributeForTaskKeysDTO) Implements IAttributes.GetHeadersForTaskKeys
      ' Inactive attributes are included here, and the key is returned as text.
      Return (From au In Session.Context.RndvAu
              Order By au.SHORT_DESC
              Select New AttributeForTaskKeysDTO With {.ID = au.AU.ToString,
                  .Version = au.VERSION, .ShortDescription = au.SHORT_DESC,
                  .ValueListType = au.VALUE_LIST_TP})

   End Function


   ''' <summary>
   ''' Utility function to try to populate description informations
   ''' </summary>
   ''' <param name="aAttributes"></param>
   ''' <remarks></remarks>
   Friend Sub TryPopulateDescriptions(ByRef aAttributes As List(Of AttributeDTO))
      ' for older tasks, the descriptions have not been populated.
         For Each lAttribute In aAttributes
            ' Only DTOs with ObjectVersion -1 get their descriptions filled.
            If (lAttribute.ObjectVersion = -1) Then
               ' Entities already loaded into the context are checked first, which avoids a
               ' database round trip.
               Dim lRecord = Session.Context.RndvAu.Local.Where(Function(lAu As RndvAu) lAu.AU = lAttribute.ID.Value AndAlso lAu.ACTIVE = NullableBool.True).SingleOrDefault
               If (lRecord Is Nothing) Then
                  ' SingleOrDefault throws if more than one active row has this key.
                  lRecord = Session.Context.RndvAu.Where(Function(lAu As RndvAu) lAu.AU = lAttribute.ID.Value AndAlso lAu.ACTIVE = NullableBool.True).SingleOrDefault
                  ' may be inactive, so just get a version for the description.  shouldn't change
                  If (lRecord Is Nothing) Then
                     ' If no active row exists, the highest version is used whatever its state.
                     lRecord = Session.Context.RndvAu.Where(Function(lAu As RndvAu) lAu.AU = lAttribute.ID.Value).OrderByDescending(Function(x As RndvAu) x.VERSION).FirstOrDefault
                  End If
               End If
               If (Not lRecord Is Nothing) Then
                  lAttribute.Description = lRecord.DESCRIPTION
                  lAttribute.ShortDescription = lRecord.SHORT_DESC
                  lAttribute.Format = lRecord.FORMAT
               End If
            End If
            ' OriginalValue is set for every item, including those whose descriptions were left
            ' unchanged.
            lAttribute.OriginalValue = lAttribute.Value
         Next
   End Sub


End Class
