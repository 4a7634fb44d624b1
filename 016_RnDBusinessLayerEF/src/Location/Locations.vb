' Exposes location header records from the session's RndvLo set as LocationHeaderDTO objects, each
' projected through CustomMapper.RndvLo_Dto. GetActiveHeaders builds on GetHeaders as a query that
' has not yet run, while GetLocations filters by type and runs its query at once.
Imports System.Data.Entity
Imports AutoMapper
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Location
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Location
  Public Class Locations
    Inherits BusinessObject
    Implements ILocations

    ''' <summary>
    ''' The session supplies the context that every query here reads from.
    ''' </summary>
    Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    <Log>
    Friend Function GetHeaders() As IQueryable(Of LocationHeaderDTO) Implements ILocations.GetHeaders
      Return Session.Context.RndvLo.Select(Of LocationHeaderDTO)(CustomMapper.RndvLo_Dto).AsQueryable()
    End Function

    <Log>
    Public Function GetActiveHeaders() As IQueryable(Of LocationHeaderDTO) Implements ILocations.GetActiveHeaders
      ' Adds the filter to the query from GetHeaders, so nothing runs until the caller enumerates;
      ' only rows whose Active equals exactly 1 pass.
      Return GetHeaders().Where(Function(x) x.Active = 1)
    End Function

    <Log>
    Public Function GetLocations(aLocationType As Decimal) As IEnumerable(Of LocationHeaderDTO) Implements ILocations.GetLocations
      ' Filters on the raw LO_TYPE column before projection, so only matching rows are mapped.
      Dim ltLocations = Session.Context.RndvLo.Where(Function(x) x.LO_TYPE = aLocationType)
      ' ToList runs the query immediately and returns a fixed list; if no location has that type,
      ' the list is empty.
      Return ltLocations.Select(Of LocationHeaderDTO)(CustomMapper.RndvLo_Dto).ToList()
    End Function
  End Class
End Namespace
