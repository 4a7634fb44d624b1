Imports System.Data.Entity
Imports System.Web.Http.OData.Query
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.EquipmentType

Namespace EquipmentType
''' <summary>
''' Serves equipment type headers as DTO projections of the context's RndvEqTp set, either shaped by
''' OData query options or found by a text filter and paged. Both paths project through
''' CustomMapper.RndvEqTp_Dto, and both read from the session given to the constructor. The queries
''' are returned unexecuted and run only when the caller enumerates them.
''' </summary>
Public Class EquipmentTypes
  Inherits BusinessObject
  Implements IEquipmentTypes
#Region " Constructors "

  Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

#End Region

#Region " Implementations "

  Public Function GetHeaders(ByVal aOqo As ODataQueryOptions(Of EquipmentTypeHeaderDTO)) As IQueryable(Of EquipmentTypeHeaderDTO) Implements IEquipmentTypes.GetHeaders
    Dim lHeadersSelector = Session.Context.RndvEqTp.Select(CustomMapper.RndvEqTp_Dto)

    ' Without query options, the whole set is returned unfiltered.
    If aOqo Is Nothing Then
      Return lHeadersSelector
    Else
      ' The options apply to the already projected query, so their filters and ordering name DTO
      ' properties. AsNoTracking keeps the context from tracking the results.
      Return aOqo.ApplyTo(lHeadersSelector).AsNoTracking.AsQueryable()
    End If
  End Function

  Friend Function GetHeaders(ByVal aFilter As String, ByVal aSkip As Integer, ByVal aTake As Integer) As IQueryable(Of EquipmentTypeHeaderDTO) Implements IEquipmentTypes.GetHeaders
    ' An empty or null filter becomes "", and Contains("") matches every row, so all types are
    ' paged.
    Dim lLcFilter As String = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower
    ' Both sides are lowercased, so the match ignores case. Ordering before Skip/Take keeps the
    ' pages consistent: aSkip 20 and aTake 10 return the 21st to 30th matches.
    Return Session.Context.RndvEqTp.Where(Function(x) x.SHORT_DESC.ToLower.Contains(lLcFilter) OrElse x.DESCRIPTION.ToLower.Contains(lLcFilter)) _
                                   .OrderBy(Function(x) x.SHORT_DESC) _
                                   .ThenBy(Function(x) x.DESCRIPTION) _
                                   .Skip(aSkip).Take(aTake) _
                                   .Select(CustomMapper.RndvEqTp_Dto)
  End Function

#End Region
End Class
End Namespace
