' Turns raw audit-trail values into what a reader should see for one history detail row, changing
' the passed HistoryDetailsDTO in place instead of returning a result. The history table type
' picks the branch, and PropertyKeyName picks the field within it. Codes for specification type,
' frame and location are swapped for descriptions, one date field gets a localized caption, and
' value fields of IIVALUE, VALUE_S and IEVALUE tables get a Sanitize flag from a database lookup.
' Rows whose type or key matches no branch leave the DTO untouched, including any Sanitize value
' it already had.
Imports RnD.BusinessLayer.Interfaces.History
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Common.Extension
Imports System.Globalization
Imports System.Resources

Namespace History

    Partial Public Class History
        Inherits BusinessObject
        Implements IHistory

#Region "Functions"

#Region "FillAuditValues"
        ''' <summary>
        ''' The resource manager and culture are used only for the caption lookup. PropertyKeyName
        ''' must not be Nothing whenever aTableType matches a branch, because Equals is called on it
        ''' directly; matching is ordinal and case-sensitive, so "lo" is not treated as "LO".
        ''' </summary>
        Private Sub FillAuditValues(lHistoryDetailsDto As HistoryDetailsDTO, aTableType As Type, aCurrentResource As ResourceManager, aCulture As CultureInfo)

            ' ReferenceEquals on Type objects matches only the exact type, so a subclass of one of
            ' these detail types falls through every branch. Specification and frame history share
            ' the same three field rules.
            If ReferenceEquals(aTableType, GetType(RndvSpHsDetails)) Or ReferenceEquals(aTableType, GetType(RndvFrHsDetails)) Then

                If lHistoryDetailsDto.PropertyKeyName.Equals("STYPE") Then
                    ' Both values go through the same lookup so the old and new columns show the
                    ' same kind of text; converting only one would mix codes and descriptions in a
                    ' single row.
                    lHistoryDetailsDto.NewValue = GetSpecificationTypeDescription(lHistoryDetailsDto.NewValue)
                    lHistoryDetailsDto.OldValue = GetSpecificationTypeDescription(lHistoryDetailsDto.OldValue)
                ElseIf lHistoryDetailsDto.PropertyKeyName.Equals("EFFECTIVE_FROM") Then
                    ' Only the caption is replaced; the stored date values stay as they are. If
                    ' the resource key is missing, GetString yields Nothing and the caption is
                    ' lost.
                    lHistoryDetailsDto.PropertyName = aCurrentResource.GetString("PLANNED_EFFECTIVE_DATE", aCulture)
                ElseIf lHistoryDetailsDto.PropertyKeyName.Equals("FR") Then
                    ' Same pairing as the type lookup above, applied to the frame code.
                    lHistoryDetailsDto.NewValue = GetFrameShortDescription(lHistoryDetailsDto.NewValue)
                    lHistoryDetailsDto.OldValue = GetFrameShortDescription(lHistoryDetailsDto.OldValue)
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvRqLoHsDetails)) Then

                ' The four location history branches that follow are identical and convert only
                ' the LO field, so a change to the rule means editing each of them.
                If lHistoryDetailsDto.PropertyKeyName.Equals("LO") Then
                    ' Old and new location codes are replaced through the same helper, so both
                    ' sides read alike.
                    lHistoryDetailsDto.NewValue = GetLocationShortDescription(lHistoryDetailsDto.NewValue)
                    lHistoryDetailsDto.OldValue = GetLocationShortDescription(lHistoryDetailsDto.OldValue)
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvScLoHsDetails)) Then

                ' Same location rule as the branch above, for another history table.
                If lHistoryDetailsDto.PropertyKeyName.Equals("LO") Then
                    lHistoryDetailsDto.NewValue = GetLocationShortDescription(lHistoryDetailsDto.NewValue)
                    lHistoryDetailsDto.OldValue = GetLocationShortDescription(lHistoryDetailsDto.OldValue)
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvStLoHsDetails)) Then

                ' Same location rule again.
                If lHistoryDetailsDto.PropertyKeyName.Equals("LO") Then
                    lHistoryDetailsDto.NewValue = GetLocationShortDescription(lHistoryDetailsDto.NewValue)
                    lHistoryDetailsDto.OldValue = GetLocationShortDescription(lHistoryDetailsDto.OldValue)
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvRtLoHsDetails)) Then

                ' Last of the four location branches.
                If lHistoryDetailsDto.PropertyKeyName.Equals("LO") Then
                    lHistoryDetailsDto.NewValue = GetLocationShortDescription(lHistoryDetailsDto.NewValue)
                    lHistoryDetailsDto.OldValue = GetLocationShortDescription(lHistoryDetailsDto.OldValue)
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvRqIiHsDetails)) Then

                ' Both the main value key and the plain value key get the same treatment; other
                ' keys of this table are not flagged.
                If lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE") Then
                    ' Sanitize ends up False when at least one history detail of the same
                    ' transaction and event (TrSeq, EvSeq) joins on IINODE, ICNODE and RQ to a
                    ' current item whose DSP_TP is RichTextBox, and True otherwise. Example: TrSeq
                    ' 10, EvSeq 3 joining to an item with DSP_TP RichTextBox makes Any() True, so
                    ' Sanitize is False; with no such item it is True. The filter does not look at
                    ' the property key, so any rich-text item in that transaction and event
                    ' decides the flag.
                    lHistoryDetailsDto.Sanitize = Not ((From lRqIiHsDt In Session.Context.RndvRqIiHsDetails.Where(Function(lRqIiHsDt) lRqIiHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lRqIiHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lRqIi In Session.Context.RndvRqIi On lRqIiHsDt.IINODE Equals lRqIi.IINODE And lRqIiHsDt.ICNODE Equals lRqIi.ICNODE And lRqIiHsDt.RQ Equals lRqIi.RQ
                                                        Where lRqIi.DSP_TP = DisplayType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvScIiHsDetails)) Then

                If lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE") Then
                    ' Same rule as the RqIi branch, with SC as the owning key in the join.
                    lHistoryDetailsDto.Sanitize = Not ((From lScIiHsDt In Session.Context.RndvScIiHsDetails.Where(Function(lScIiHsDt) lScIiHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lScIiHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lScIi In Session.Context.RndvScIi On lScIiHsDt.IINODE Equals lScIi.IINODE And lScIiHsDt.ICNODE Equals lScIi.ICNODE And lScIiHsDt.SC Equals lScIi.SC
                                                        Where lScIi.DSP_TP = DisplayType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvPlIiHsDetails)) Then

                If lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE") Then
                    ' Same rule, owning key PL.
                    lHistoryDetailsDto.Sanitize = Not ((From lPlIiHsDt In Session.Context.RndvPlIiHsDetails.Where(Function(lPlIiHsDt) lPlIiHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lPlIiHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lPlIi In Session.Context.RndvPlIi On lPlIiHsDt.IINODE Equals lPlIi.IINODE And lPlIiHsDt.ICNODE Equals lPlIi.ICNODE And lPlIiHsDt.PL Equals lPlIi.PL
                                                        Where lPlIi.DSP_TP = DisplayType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvWfIiHsDetails)) Then

                If lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE") Then
                    ' Same rule, owning key WF.
                    lHistoryDetailsDto.Sanitize = Not ((From lWfIiHsDt In Session.Context.RndvWfIiHsDetails.Where(Function(lWfIiHsDt) lWfIiHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lWfIiHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lWfIi In Session.Context.RndvWfIi On lWfIiHsDt.IINODE Equals lWfIi.IINODE And lWfIiHsDt.ICNODE Equals lWfIi.ICNODE And lWfIiHsDt.WF Equals lWfIi.WF
                                                        Where lWfIi.DSP_TP = DisplayType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvWsIiHsDetails)) Then

                If lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE") Then
                    ' Same rule, owning key WS.
                    lHistoryDetailsDto.Sanitize = Not ((From lWsIiHsDt In Session.Context.RndvWsIiHsDetails.Where(Function(lWsIiHsDt) lWsIiHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lWsIiHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lWsIi In Session.Context.RndvWsIi On lWsIiHsDt.IINODE Equals lWsIi.IINODE And lWsIiHsDt.ICNODE Equals lWsIi.ICNODE And lWsIiHsDt.WS Equals lWsIi.WS
                                                        Where lWsIi.DSP_TP = DisplayType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvSpIiHsDetails)) Then

                If lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE") Then
                    ' Same rule, owning key SP.
                    lHistoryDetailsDto.Sanitize = Not ((From lSpIiHsDt In Session.Context.RndvSpIiHsDetails.Where(Function(lSpIiHsDt) lSpIiHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lSpIiHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lSpIi In Session.Context.RndvSpIi On lSpIiHsDt.IINODE Equals lSpIi.IINODE And lSpIiHsDt.ICNODE Equals lSpIi.ICNODE And lSpIiHsDt.SP Equals lSpIi.SP
                                                        Where lSpIi.DSP_TP = DisplayType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvSchEvIiHsDetails)) Then

                If lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("IIVALUE") Then
                    ' Same rule, with EV as the third join key.
                    lHistoryDetailsDto.Sanitize = Not ((From lSchEvIiHsDt In Session.Context.RndvSchEvIiHsDetails.Where(Function(lSchEvIiHsDt) lSchEvIiHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lSchEvIiHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lSchEvIi In Session.Context.RndvSchEvIi On lSchEvIiHsDt.IINODE Equals lSchEvIi.IINODE And lSchEvIiHsDt.ICNODE Equals lSchEvIi.ICNODE And lSchEvIiHsDt.EV Equals lSchEvIi.EV
                                                        Where lSchEvIi.DSP_TP = DisplayType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvScMeCellHsDetails)) Then

                ' Cell history uses VALUE_S keys instead of IIVALUE keys.
                If lHistoryDetailsDto.PropertyKeyName.Equals("VALUE_S_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("VALUE_S") Then
                    ' The join needs five keys (MENODE, SC, PGNODE, PANODE, CELL), and the test is
                    ' CELL_TP against CellType.RichTextBox rather than DSP_TP; a mismatch on any
                    ' key drops the row from the existence check.
                    lHistoryDetailsDto.Sanitize = Not ((From lScMeCellHsDt In Session.Context.RndvScMeCellHsDetails.Where(Function(lScMeCellHsDt) lScMeCellHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lScMeCellHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lScMeCell In Session.Context.RndvScMeCell On lScMeCellHsDt.MENODE Equals lScMeCell.MENODE And lScMeCellHsDt.SC Equals lScMeCell.SC And lScMeCellHsDt.PGNODE Equals lScMeCell.PGNODE And lScMeCellHsDt.PANODE Equals lScMeCell.PANODE And lScMeCellHsDt.CELL Equals lScMeCell.CELL
                                                        Where lScMeCell.CELL_TP = CellType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvMtCellHsDetails)) Then

                If lHistoryDetailsDto.PropertyKeyName.Equals("VALUE_S_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("VALUE_S") Then
                    ' Joining on MT, CELL and VERSION ties the check to the same version of the
                    ' cell as the history row, so a rich-text cell in another version does not
                    ' affect the flag.
                    lHistoryDetailsDto.Sanitize = Not ((From lMtCellHsDt In Session.Context.RndvMtCellHsDetails.Where(Function(lMtCellHsDt) lMtCellHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lMtCellHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lMtCell In Session.Context.RndvMtCell On lMtCellHsDt.MT Equals lMtCell.MT And lMtCellHsDt.CELL Equals lMtCell.CELL And lMtCellHsDt.VERSION Equals lMtCell.VERSION
                                                        Where lMtCell.CELL_TP = CellType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvIpIeHsDetails)) Then

                ' IEVALUE keys take the same path as the IIVALUE ones.
                If lHistoryDetailsDto.PropertyKeyName.Equals("IEVALUE_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("IEVALUE") Then
                    ' Join on IP, IE and VERSION, and the test returns to DSP_TP.
                    lHistoryDetailsDto.Sanitize = Not ((From lIpIeHsDt In Session.Context.RndvIpIeHsDetails.Where(Function(lIpIeHsDt) lIpIeHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lIpIeHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lIpIe In Session.Context.RndvIpIe On lIpIeHsDt.IP Equals lIpIe.IP And lIpIeHsDt.IE Equals lIpIe.IE And lIpIeHsDt.VERSION Equals lIpIe.VERSION
                                                        Where lIpIe.DSP_TP = DisplayType.RichTextBox).Any())
                End If

            ElseIf ReferenceEquals(aTableType, GetType(RndvIeHsDetails)) Then

                If lHistoryDetailsDto.PropertyKeyName.Equals("IEVALUE_MAIN") OrElse lHistoryDetailsDto.PropertyKeyName.Equals("IEVALUE") Then
                    ' Only IE and VERSION form the join here. Each of these lookups runs one
                    ' existence query per call, so filling many value rows costs one database
                    ' round trip per matching row.
                    lHistoryDetailsDto.Sanitize = Not ((From lIeHsDt In Session.Context.RndvIeHsDetails.Where(Function(lIeHsDt) lIeHsDt.TR_SEQ = lHistoryDetailsDto.TrSeq And lIeHsDt.EV_SEQ = lHistoryDetailsDto.EvSeq)
                                                        Join lIe In Session.Context.RndvIe On lIeHsDt.IE Equals lIe.IE And lIeHsDt.VERSION Equals lIe.VERSION
                                                        Where lIe.DSP_TP = DisplayType.RichTextBox).Any())
                End If

            End If

        End Sub

#End Region

#End Region

    End Class

End Namespace
