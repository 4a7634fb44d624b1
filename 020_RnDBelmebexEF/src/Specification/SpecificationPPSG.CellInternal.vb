' Creates, updates or deletes one PPSG cell for a given row and layout column, and records history
' for each change. The function looks for the cell among entities the EF context already tracks,
' then in the database. It then either writes the new value, removes the cell when the value is
' blank, or creates a cell when none exists and a value is supplied. It returns whether anything
' changed, and for attribute columns it refreshes the cell's attribute value list after a change.
Imports System.Data.Entity
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.[Stubs]
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Sorting
Imports RnD.Common
Imports RnD.Common.BusinessLayer
Imports RnD.Common.BusinessLayer.Base
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Specification
    Partial Public Class SpecificationPPSG
        Inherits PPSGInfoFieldBase(Of SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord, RndvSpIiPpsgAu, RndvSpIiPpsgRow, SpPpsgRowStub)
        Implements ISpecificationPPSG

        Private Function CreateOrUpgradePpsgCellInternal(aPpsgRow As RndvSpIiPpsgRow, aColumn As PPSGLayoutColumnDTO,
                                                         aFieldName As String,
                                                         aValue As Values(Of RndvSpIiPpsgCell),
                                                         aHistorySetter As IHistorySetter,
                                                         Optional aPpsgAttributeStub As Stubs.PPSGAttributeStub = Nothing) As Boolean
            ' Tracked entities are searched first so that cells added earlier in this session but
            ' not yet saved are found. A cell is identified by the row's SP, SP_VERSION, ICNODE,
            ' IINODE and PR_SEQ plus the column SEQ.
            Dim wPpsgCell = Session.Context.RndvSpIiPpsgCell.
                Local.FirstOrDefault(
                    Function(x) x.SP = aPpsgRow.SP AndAlso
                            x.SP_VERSION = aPpsgRow.SP_VERSION AndAlso
                            x.ICNODE = aPpsgRow.ICNODE AndAlso
                            x.IINODE = aPpsgRow.IINODE AndAlso
                            x.PR_SEQ = aPpsgRow.PR_SEQ AndAlso
                            x.LY_SEQ = aColumn.SEQ)
            Dim wHasChanged = False
            Dim wRemoved = False
            If wPpsgCell Is Nothing Then
                ' Falls back to a database query only when no tracked cell matches.
                wPpsgCell = Session.Context.RndvSpIiPpsgCell.FirstOrDefault(
                    Function(x) x.SP = aPpsgRow.SP AndAlso
                        x.SP_VERSION = aPpsgRow.SP_VERSION AndAlso
                        x.ICNODE = aPpsgRow.ICNODE AndAlso
                        x.IINODE = aPpsgRow.IINODE AndAlso
                        x.PR_SEQ = aPpsgRow.PR_SEQ AndAlso
                        x.LY_SEQ = aColumn.SEQ)
            End If

            If wPpsgCell IsNot Nothing Then
                ' A value counts as cleaned when its string part is null or whitespace and its
                ' numeric part is absent, so ValueS "  " with no ValueF leads to removal even if
                ' HasValue is true.
                Dim wIsCleaned As Boolean = (String.IsNullOrWhiteSpace(aValue.ValueS)) AndAlso (Not aValue.ValueF.HasValue)
                If aValue.HasValue AndAlso (Not wIsCleaned) Then
                    ' The existing InternalFormat is overwritten only when the translator returns
                    ' a format.
                    Dim wAttributeFormat = AttributeTranslatorPPSG.GetFormatForAttributes(aColumn, aPpsgAttributeStub, wPpsgCell)
                    If wAttributeFormat IsNot Nothing Then wPpsgCell.InternalFormat = wAttributeFormat
                    wHasChanged = aValue.SetValueFor(wPpsgCell)
                    aHistorySetter.SetUpdateWhatString(wPpsgCell, GetWhatAdditionalProperties(wPpsgCell.SP, wPpsgCell.IC,
                                                                                          wPpsgCell.ICNODE, wPpsgCell.IINODE,
                                                                                          wPpsgCell.PR_SEQ,
                                                                                          wPpsgCell.SP_VERSION))
                Else
                    ' The removal is recorded in history, and wRemoved keeps the cell from being
                    ' re-added to the row below.
                    wPpsgCell.VALUE_S = Nothing
                    Session.Context.RndvSpIiPpsgCell.Remove(wPpsgCell)
                    aHistorySetter.SetRemoveWhatString(
                        wPpsgCell,
                        GetWhatAdditionalProperties(wPpsgCell.SP, wPpsgCell.IC, wPpsgCell.ICNODE, wPpsgCell.IINODE,
                                                    wPpsgCell.PR_SEQ, wPpsgCell.SP_VERSION))
                    wHasChanged = True
                    wRemoved = True
                End If


            ElseIf aValue.HasValue Then
                ' Reached only when no cell exists and a value is given; with neither a cell nor a
                ' value, nothing is done and the result is False.
                wPpsgCell = CreatePpsgCellEntity(aPpsgRow.SP, aPpsgRow.SP_VERSION, aPpsgRow.IC, aPpsgRow.ICNODE,
                    aPpsgRow.IINODE,
                    aPpsgRow.PR_SEQ, aColumn, aFieldName, aValue, aHistorySetter, aPpsgAttributeStub)
                wHasChanged = True
            End If
            ' Both updated and newly created cells are attached to the row's cell collection.
            If wPpsgCell IsNot Nothing AndAlso (Not wRemoved) Then aPpsgRow.RndvSpIiPpsgCell.Add(wPpsgCell)


            ' Attribute and dynamic attribute columns need their value list rebuilt only after an
            ' actual change.
            If wHasChanged AndAlso (aColumn.IsAttributeField OrElse aColumn.IsDynamicAttributeField) Then
                Dim wIPPSGCellEntityWithAttributes = AttributeTranslatorPPSG.GetCellValueListUpdated(aColumn, wPpsgCell,
                                                                                                     aPpsgAttributeStub)
                wPpsgCell = wIPPSGCellEntityWithAttributes
            End If
            ' True when the value was set, a cell was removed or a cell was created.
            Return wHasChanged

        End Function
    End Class
End Namespace
