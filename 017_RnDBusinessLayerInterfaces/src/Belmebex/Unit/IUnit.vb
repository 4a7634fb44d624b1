Option Strict On
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports System.Web.Http.OData.Query
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports LorriVio.SolverWrapper.Common

Namespace Belmebex.Unit
''' <summary>
''' Defines the methods used for performing data operations on the IUnit domain model.
''' </summary>
Public Interface IUnit

    ''' <summary>
    ''' Get all units
    ''' </summary>
    ''' <returns></returns>
    Function GetHeaders() As IQueryable(Of UnitDTO)

    ''' <summary>
    ''' Get unit detail by unit code.
    ''' </summary>
    ''' <param name="id">The id of the unit. </param>
    ''' <returns>UnitDTO</returns>
    Function GetFull(id As Decimal?) As UnitDTO

    ''' <summary>
    ''' Update unit.
    ''' </summary>
    ''' <param name="aNewUnit">The new unit state.</param>
    ''' <param name="aOldUnit">The old specification state.</param>
    ''' <remarks></remarks>
    Sub UpdateUnit(ByVal aNewUnit As UnitDTO,
                   ByVal aOldUnit As UnitDTO)


    ''' <summary>
    ''' Create a new unit.  
    ''' </summary>
    Function CreateUnit() As UnitDTO

End Interface

End Namespace
