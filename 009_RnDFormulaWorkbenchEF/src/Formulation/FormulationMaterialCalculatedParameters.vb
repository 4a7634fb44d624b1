' Makes one material's calculated-parameter rows match the list on its DTO, using the session's EF
' context and its change tracker. SaveOrUpdate builds a working list from the material's loaded
' children plus matching rows still pending as Added. It pairs each DTO with a row by MAT, RQ, PR
' and PR_SEQ: a paired row is updated through Update, and an unpaired DTO becomes a new row
' through Save. Rows left over are removed from the material, and pending ones are detached. Save
' and Update convert the DTO's unit through a UnitPropertyHandler that is created lazily on first
' use.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Extensions
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Unit

Namespace Formulation
    Public Class FormulationMaterialCalculatedParameters
        Inherits FWBBusinessObject
        Implements IFormulationMaterialCalculatedParameters

        Private _mUnitPropertyHandler As UnitPropertyHandler

        ''' <summary>
        ''' Gets the unit main property handler.
        ''' </summary>
        ''' <value>
        ''' The unit main property handler.
        ''' </value>
        Private ReadOnly Property UnitPropertyHandler As UnitPropertyHandler
            Get
                ' The handler is created on first access and then reused for every later Save or
                ' Update on this instance.
                If _mUnitPropertyHandler Is Nothing Then
                    _mUnitPropertyHandler = New UnitPropertyHandler(Session)
                End If
                Return _mUnitPropertyHandler
            End Get
        End Property

        Protected Overrides Property ObjectTypeAbbreviation As String

        Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
            ObjectTypeAbbreviation = ObjectType.FormulationCalculatedParameter.GetDescription()
            _mUnitPropertyHandler = Nothing
        End Sub

        Public Sub SaveOrUpdate(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO) Implements IFormulationMaterialCalculatedParameters.SaveOrUpdate
            Dim lCalculatedParametersFromDB As List(Of RndvFmCPs) = aMaterialFromDb.RndvFmCPs.ToList()
            ' Rows added earlier in the same unit of work but not yet saved are not in the
            ' navigation collection; collecting them lets a repeated call match them instead of
            ' adding duplicates.
            Dim lItemsFromDBInAddedStateNotSaved = From x In Session.Context.ChangeTracker.Entries(Of RndvFmCPs)()
                                                   Where (x.State = EntityState.Added AndAlso
                                                       (x.Entity.MAT = aMaterialFromDb.UNIQUE_ID) AndAlso
                                                        (x.Entity.RQ = aMaterialFromDb.RQ) AndAlso
                                                       Not lCalculatedParametersFromDB.Contains(x.Entity))
                                                   Select x.Entity
            ' Materialized once so the detach check at the end tests against the same set of
            ' entities, not a re-run of the deferred query.
            Dim lLocalItemsFromDBInAddedStateNotSaved = lItemsFromDBInAddedStateNotSaved.ToList()
            If lLocalItemsFromDBInAddedStateNotSaved IsNot Nothing AndAlso lLocalItemsFromDBInAddedStateNotSaved.Any() Then
                lCalculatedParametersFromDB.AddRange(lLocalItemsFromDBInAddedStateNotSaved)
            End If
            ' With no DTO list, the loop is skipped and every existing row falls through to the
            ' removal loop.
            If aMaterialDTO.CalculatedParameters IsNot Nothing Then
                For Each lCalculatedParameterDTO In aMaterialDTO.CalculatedParameters
                    ' The match ignores PR_VERSION; for example, a DTO with MAT 10, RQ 3, PR 7 and
                    ' PR_SEQ 1 pairs with the row holding those four values, whatever its version.
                    Dim lCalculatedParameterFromDb As RndvFmCPs =
                            lCalculatedParametersFromDB.Where(Function(x) x.MAT = lCalculatedParameterDTO.MaterialUniqueID _
                                                  AndAlso x.RQ = lCalculatedParameterDTO.Request _
                                                  AndAlso x.PR = lCalculatedParameterDTO.ParameterID _
                                                  AndAlso x.PR_SEQ = lCalculatedParameterDTO.ParameterSequence).FirstOrDefault()
                    If lCalculatedParameterFromDb IsNot Nothing Then
                        ' The formula is compared before Update overwrites FORMULA; on a level-0
                        ' material, a changed formula marks the row's WHAT with the DataNotSaved
                        ' description.
                        If aMaterialDTO.Level = 0 AndAlso lCalculatedParameterDTO.CalculationFormula <> lCalculatedParameterFromDb.FORMULA Then
                            lCalculatedParameterFromDb.WHAT = What.DataNotSaved.GetDescription()
                        End If
                        Update(lCalculatedParameterFromDb, lCalculatedParameterDTO)
                        ' Dropping the matched row leaves only rows with no DTO in the working
                        ' list for the removal loop.
                        lCalculatedParametersFromDB.Remove(lCalculatedParameterFromDb)
                    Else
                        ' The new row is added to the context, not to aMaterialFromDb.RndvFmCPs,
                        ' so it is not in the working list of this call.
                        Save(lCalculatedParameterDTO)
                    End If
                Next
            End If

            For Each lCalculatedParameterFromDB In lCalculatedParametersFromDB
                aMaterialFromDb.RndvFmCPs.Remove(lCalculatedParameterFromDB)
                ' A pending Added row is also detached so it will not be inserted; a persisted row
                ' is only taken out of the material's collection.
                If lLocalItemsFromDBInAddedStateNotSaved.Contains(lCalculatedParameterFromDB) Then Session.Context.Entry(lCalculatedParameterFromDB).State = EntityState.Detached
            Next
        End Sub

        Public Sub Save(aCalculatedParameterDTO As FormulationCalculatedParameterDTO) Implements IFormulationMaterialCalculatedParameters.Save
            ' HEADER, IC, ICNODE and IINODE always start as empty or zero; every other field comes
            ' from the DTO, with the unit converted through the handler.
            Dim lCalculatedParameterToAdd As New RndvFmCPs() With {
                    .RQ = aCalculatedParameterDTO.Request,
                    .PR = aCalculatedParameterDTO.ParameterID,
                                            .PR_VERSION = aCalculatedParameterDTO.ParameterVersion,
                                            .PR_SEQ = aCalculatedParameterDTO.ParameterSequence,
                                            .HEADER = String.Empty,
                                            .IC = Decimal.Zero,
                                            .ICNODE = Decimal.Zero,
                                            .IINODE = Decimal.Zero,
                                            .MAT = aCalculatedParameterDTO.MaterialUniqueID,
                                            .SHORT_DESCRIPTION = aCalculatedParameterDTO.ShortDescription,
                                            .QUANTITY = aCalculatedParameterDTO.Quantity,
                                            .CONTRIBUTED_QUANTITY = aCalculatedParameterDTO.ContributedQuantity,
                                            .UNIT = UnitPropertyHandler.GetUnitMainProperty(aCalculatedParameterDTO.Unit),
                                            .FORMAT = aCalculatedParameterDTO.Format,
                                            .FORMULA = aCalculatedParameterDTO.CalculationFormula,
                                            .VALUE_S = aCalculatedParameterDTO.ValueS
                                            }
            lCalculatedParameterToAdd.LOG_HS = DefaultLogHs
            Session.Context.RndvFmCPs.AddFast(Session.Context, lCalculatedParameterToAdd)
        End Sub

        Public Sub Update(aCalculatedParameterFromDb As RndvFmCPs, aCalculatedParameterDTO As FormulationCalculatedParameterDTO) Implements IFormulationMaterialCalculatedParameters.Update
            ' Only the descriptive, unit and value fields are overwritten; the key fields,
            ' PR_VERSION and LOG_HS keep their stored values.
            aCalculatedParameterFromDb.SHORT_DESCRIPTION = aCalculatedParameterDTO.ShortDescription
            aCalculatedParameterFromDb.QUANTITY = aCalculatedParameterDTO.Quantity
            aCalculatedParameterFromDb.CONTRIBUTED_QUANTITY = aCalculatedParameterDTO.ContributedQuantity
            aCalculatedParameterFromDb.UNIT = UnitPropertyHandler.GetUnitMainProperty(aCalculatedParameterDTO.Unit)
            aCalculatedParameterFromDb.FORMAT = aCalculatedParameterDTO.Format
            aCalculatedParameterFromDb.FORMULA = aCalculatedParameterDTO.CalculationFormula
            aCalculatedParameterFromDb.VALUE_S = aCalculatedParameterDTO.ValueS
        End Sub

    End Class
End Namespace
