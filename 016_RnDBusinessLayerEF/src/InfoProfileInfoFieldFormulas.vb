' Stores the calculation formulas that belong to one info-field row of an info profile, and reads
' them back as DTOs. Update compares a new formula list with the previous one. Each new formula is
' added or updated, depending on whether a stored row with its ID exists under the parent's keys.
' Previous formulas that are missing from the new list are deleted. The Map overloads convert
' between the DTO and the entity and copy the parent's keys onto the entity.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Public Class InfoProfileInfoFieldFormulas
    Inherits BusinessObject
    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    <Log()>
    Public Sub Update(aNewFormulas As List(Of CalculationFormulaDTO), aOldFormulas As List(Of CalculationFormulaDTO), aParent As RndvIpIe)
        Save(aNewFormulas, aOldFormulas, aParent)
    End Sub

#Region "Save"
    <Log()>
    Private Sub Save(aNewFormulas As List(Of CalculationFormulaDTO), aOldFormulas As List(Of CalculationFormulaDTO), aParent As RndvIpIe)

        ' A null list for either argument is treated as empty, so passing Nothing as the new list
        ' deletes every previous formula that is still stored.
        If aOldFormulas Is Nothing Then
            aOldFormulas = New List(Of CalculationFormulaDTO)
        End If
        If aNewFormulas Is Nothing Then
            aNewFormulas = New List(Of CalculationFormulaDTO)
        End If

        ' add or update new formulas
        For Each lFormula In aNewFormulas
            Dim lOldFormula As CalculationFormulaDTO = Nothing
            lOldFormula = aOldFormulas.FirstOrDefault(Function(aX)
                                                          Return aX.ID = lFormula.ID
                                                      End Function)
            ' The choice between adding and updating depends on this stored-row lookup by ID and
            ' parent keys, not on whether a match was found in the previous list.
            Dim lItemFromDb = Session.Context.RndvIpIeFormula.FindFast(Session.Context, lFormula.ID, aParent.IP, aParent.VERSION, aParent.IE, aParent.SEQ)

            ' Each matched previous formula is removed from aOldFormulas, so after this loop the
            ' list holds only formulas absent from the new list. For example, with old IDs 1,2,3
            ' and new IDs 2,4, formulas 2 and 4 are handled here and 1 and 3 are deleted below.
            If lOldFormula IsNot Nothing Then
                aOldFormulas.Remove(lOldFormula)
            End If

            AddOrUpdate(lFormula, lOldFormula, lItemFromDb, aParent)
        Next

        ' remove all formulas that should no longer exist
        For Each lOldItem In aOldFormulas.Select(Function(lOldInfoField) New With {.lItemFromDatabase = Session.Context.RndvIpIeFormula.FindFast(Session.Context, lOldInfoField.ID, aParent.IP, aParent.VERSION, aParent.IE, aParent.SEQ)})
            ' A previous formula with no stored row is skipped instead of failing.
            If lOldItem.lItemFromDatabase IsNot Nothing Then
                Session.Context.RndvIpIeFormula.RemoveFast(Session.Context, lOldItem.lItemFromDatabase)
            End If
        Next

    End Sub

    <Log()>
    Private Sub AddOrUpdate(aNewFormula As CalculationFormulaDTO, aOldFormula As CalculationFormulaDTO, aItemFromDb As RndvIpIeFormula, aParent As RndvIpIe)
        If aItemFromDb Is Nothing Then
            AddFormulas(aNewFormula, aParent)
        Else
            UpdateFormulas(aNewFormula, aOldFormula, aItemFromDb, aParent)
        End If
    End Sub

    <Log()>
    Private Sub AddFormulas(aNewFormula As CalculationFormulaDTO, aParent As RndvIpIe)
        Dim lItemFromDb = Map(aNewFormula, aParent)
        ' This Map overload does not set ID, so the incoming DTO's ID is discarded and a new one
        ' comes from the sequence generator.
        lItemFromDb.ID = SequenceGenerator.GetSequence(Of RndvIpIeFormula)()
        Session.Context.RndvIpIeFormula.AddFast(Session.Context, lItemFromDb)
    End Sub

    <Log()>
    Private Sub UpdateFormulas(aNewFormula As CalculationFormulaDTO, aOldFormula As CalculationFormulaDTO, aItemFromDb As RndvIpIeFormula, aParent As RndvIpIe)

        Dim lCompare = CompareObjectsUtils.GetObjectComparer(GetType(CalculationFormulaDTO))

        ' When there is no previous DTO, the stored row is the baseline, so an unchanged formula
        ' causes no write.
        Dim lOldFormulaDTO = If(aOldFormula IsNot Nothing, aOldFormula, Map(aItemFromDb))
        Dim lResult = lCompare.Compare(aNewFormula, lOldFormulaDTO)

        If lResult.Differences.Any() Then
            ' The comparison result is applied to a DTO rebuilt from the stored row, and that DTO
            ' is then written back onto the row. The row's ID is never overwritten.
            Dim lNewFormula = Map(aItemFromDb)
            lResult.SetObjectDifferenceOnly(lNewFormula)
            Map(lNewFormula, aParent, aItemFromDb)
        End If
    End Sub
#End Region

#Region "Map"
    <Log>
    Private Sub Map(lFormula As CalculationFormulaDTO, aParent As RndvIpIe, aItemFromDb As RndvIpIeFormula)
        ' Overwrites the identifier and formula text and re-keys the entity to the parent. This
        ' overload serves updates; the Friend overload builds a new entity for inserts.
        aItemFromDb.IDENTIFIER = lFormula.Identifier
        aItemFromDb.CALC_FORMULA = lFormula.CalculationFormula

        aItemFromDb.IE = aParent.IE
        aItemFromDb.IP = aParent.IP
        aItemFromDb.IE_SEQ = aParent.SEQ
        aItemFromDb.IP_VERSION = aParent.VERSION
    End Sub

    <Log>
    Private Function Map(aItemFromDb As RndvIpIeFormula) As CalculationFormulaDTO
        Return New CalculationFormulaDTO With {
            .CalculationFormula = aItemFromDb.CALC_FORMULA,
            .Identifier = aItemFromDb.IDENTIFIER,
            .ID = aItemFromDb.ID}
    End Function

    <Log>
    Friend Function Map(lFormula As CalculationFormulaDTO, infoField As RndvIpIe) As RndvIpIeFormula
        Return New RndvIpIeFormula With {
            .IDENTIFIER = lFormula.Identifier,
            .CALC_FORMULA = lFormula.CalculationFormula,
            .IE = infoField.IE,
            .IP = infoField.IP,
            .IE_SEQ = infoField.SEQ,
            .IP_VERSION = infoField.VERSION
        }
    End Function
#End Region

#Region "Get"

    <Log()>
    Public Function GetAll(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal, aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aInfoFieldSequence As Decimal) As List(Of CalculationFormulaDTO)

        ' Returns an empty list when no formula matches.
        Return Session.Context.RndvIpIeFormula.Where(Function(lFormula) lFormula.IP = aInfoProfileId AndAlso lFormula.IP_VERSION = aInfoProfileVersion AndAlso lFormula.IE = aInfoFieldId AndAlso lFormula.IE_SEQ = aInfoFieldSequence).Select(Function(lFormula) New CalculationFormulaDTO With {.CalculationFormula = lFormula.CALC_FORMULA, .Identifier = lFormula.IDENTIFIER, .ID = lFormula.ID}).ToList()
    End Function

#End Region

End Class
