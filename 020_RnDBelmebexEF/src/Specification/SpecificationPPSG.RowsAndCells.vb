' Creates or updates the row and cell entities of a specification's PPSG grid and records add or
' update history for each through the history setter passed in. A row is looked up by SP,
' SP_VERSION, ICNODE, IINODE and PR_SEQ, first among tracked entities and then by query. A new row
' is built from the stub and takes its description texts from the matching PR record. Cells are
' built by one shared routine that copies key values from a row and layout values from a column.
' No save is issued here; new entities are only added to the context.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
Partial Public Class SpecificationPPSG
    Inherits RnD.BusinessLayer.EF.Base.PPSGInfoFieldBase(Of SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord, RndvSpIiPpsgAu, RndvSpIiPpsgRow, RnD.BusinessLayer.EF.Stubs.SpPpsgRowStub)
    Implements RnD.BusinessLayer.Interfaces.ISpecificationPPSG

    ''' <summary>
    ''' Returns a result holding the found or new row. IsNew is True only when the row was created.
    ''' IsUpdated is True when the row is new or when FORMAT, ORDER_NUMBER, UNIT or FREQ_TP differ
    ''' from the stub. The Log attribute keeps this method out of PostSharp logging.
    ''' </summary>
    <Log(AttributeExclude:=True)>
    Private Function CreateOrUpdateRowInternal(aPpsgRowStub As RnD.BusinessLayer.EF.Stubs.SpPpsgRowStub, aRowHistorySetter As BusinessLayer.EF.IHistorySetter) As BusinessLayer.EF.CreateOrUpdateRowResult(Of RndvSpIiPpsgRow)
        Dim lResult As New BusinessLayer.EF.CreateOrUpdateRowResult(Of RndvSpIiPpsgRow)
        Dim lSpPpsgRow As RndvSpIiPpsgRow

        'First try to find the row in the local cache
        lSpPpsgRow = Session.Context.RndvSpIiPpsgRow.Local.FirstOrDefault(Function(x) x.SP = aPpsgRowStub.SP _
                                                                                   AndAlso x.SP_VERSION = aPpsgRowStub.SP_VERSION _
                                                                                   AndAlso x.ICNODE = aPpsgRowStub.ICNODE _
                                                                                   AndAlso x.IINODE = aPpsgRowStub.IINODE _
                                                                                   AndAlso x.PR_SEQ = aPpsgRowStub.PR_SEQ)
        ' Local holds tracked entities, including ones added earlier in this unit of work but not
        ' yet saved. The query below cannot see those, so checking Local first stops the same row
        ' from being added twice.
        If lSpPpsgRow Is Nothing Then
            'If it isn't in the local cache get the object from the entity context
            lSpPpsgRow = Session.Context.RndvSpIiPpsgRow.FirstOrDefault(Function(x) x.SP = aPpsgRowStub.SP _
                                                                                   AndAlso x.SP_VERSION = aPpsgRowStub.SP_VERSION _
                                                                                   AndAlso x.ICNODE = aPpsgRowStub.ICNODE _
                                                                                   AndAlso x.IINODE = aPpsgRowStub.IINODE _
                                                                                   AndAlso x.PR_SEQ = aPpsgRowStub.PR_SEQ)
        End If

        ' IC is not one of the lookup keys, so a found row keeps its stored IC even when the
        ' stub's IC differs.
        If lSpPpsgRow IsNot Nothing Then
            'Found the RndvSpIiPpsgRow with all the keys - treat it as update (even if no value properties are different)

            If (lSpPpsgRow.FORMAT <> aPpsgRowStub.FORMAT _
                    OrElse (lSpPpsgRow.ORDER_NUMBER <> aPpsgRowStub.ORDER_NUMBER _
                    OrElse lSpPpsgRow.UNIT <> aPpsgRowStub.UNIT) _
                OrElse lSpPpsgRow.FREQ_TP <> aPpsgRowStub.FREQ_TP) Then
                ' All four value fields are copied together once any one differs. For example, if
                ' only UNIT differs ("g" stored, "mg" in the stub), all four are assigned and
                ' IsUpdated becomes True.
                lSpPpsgRow.FORMAT = aPpsgRowStub.FORMAT
                lSpPpsgRow.FREQ_TP = aPpsgRowStub.FREQ_TP
                lSpPpsgRow.ORDER_NUMBER = aPpsgRowStub.ORDER_NUMBER
                lSpPpsgRow.UNIT = aPpsgRowStub.UNIT
                lResult.IsUpdated = True
            End If
            lResult.IsNew = False

            ' The history entry uses the stored row's key values, including its IC, not the
            ' stub's.
            aRowHistorySetter.SetUpdateWhatString(Of RndvSpIiPpsgRow)(lSpPpsgRow, GetWhatAdditionalProperties(lSpPpsgRow.SP, lSpPpsgRow.IC, lSpPpsgRow.ICNODE, lSpPpsgRow.IINODE, lSpPpsgRow.PR_SEQ, lSpPpsgRow.SP_VERSION))

        Else
            'Create a new RndvSpIiPpsgRow object
            lSpPpsgRow = CreatePpsgRowEntity(aPpsgRowStub, aRowHistorySetter)
            ' A new row is always reported as updated as well as new.
            lResult.IsUpdated = True
            lResult.IsNew = True
        End If
        lResult.Row = lSpPpsgRow
        Return lResult
    End Function


    ''' <summary>
    ''' Builds a row from every stub field, replaces its description texts with those of the PR
    ''' record, records add history and adds the row to the context.
    ''' </summary>
    Private Function CreatePpsgRowEntity(aPpsgRowStub As RnD.BusinessLayer.EF.Stubs.SpPpsgRowStub, aRowHistorySetter As BusinessLayer.EF.IHistorySetter) As RndvSpIiPpsgRow
        'Create a new RndvSpIiPpsgRow object

        Dim lRndvSpIiPpsgRow As New RndvSpIiPpsgRow With {.SP = aPpsgRowStub.SP _
            , .SP_VERSION = aPpsgRowStub.SP_VERSION _
            , .IC = aPpsgRowStub.IC _
            , .ICNODE = aPpsgRowStub.ICNODE _
            , .IINODE = aPpsgRowStub.IINODE _
            , .FORMAT = aPpsgRowStub.FORMAT _
            , .FREQ_TP = aPpsgRowStub.FREQ_TP _
            , .ORDER_NUMBER = aPpsgRowStub.ORDER_NUMBER _
            , .PR = aPpsgRowStub.PR _
            , .PR_VERSION = aPpsgRowStub.PR_VERSION _
            , .UNIT = aPpsgRowStub.UNIT _
            , .PR_SEQ = aPpsgRowStub.PR_SEQ _
            , .SHORT_DESC = aPpsgRowStub.SHORT_DESC _
            , .DESCRIPTION = aPpsgRowStub.DESCRIPTION}

        ' The PR record is found by PR and PR_VERSION. The result is used without a check, so a PR
        ' record for these values is expected to exist.
        Dim pr = Session.Context.RndvPr.FindFast(Session.Context, lRndvSpIiPpsgRow.PR, lRndvSpIiPpsgRow.PR_VERSION)
        Dim shortDesc As String = pr.GetValueOfPrivateProperty("SHORT_DESC_MAIN")
        Dim desc As String = pr.GetValueOfPrivateProperty("DESCRIPTION_MAIN")
        ' These assignments overwrite the SHORT_DESC and DESCRIPTION copied from the stub. The
        ' stored texts come from the PR's SHORT_DESC_MAIN and DESCRIPTION_MAIN properties, read by
        ' name.
        lRndvSpIiPpsgRow.SHORT_DESC = shortDesc
        lRndvSpIiPpsgRow.DESCRIPTION = desc
        aRowHistorySetter.SetAddWhatString(Of RndvSpIiPpsgRow)(lRndvSpIiPpsgRow, GetWhatAdditionalProperties(lRndvSpIiPpsgRow.SP, lRndvSpIiPpsgRow.IC, lRndvSpIiPpsgRow.ICNODE, lRndvSpIiPpsgRow.IINODE, lRndvSpIiPpsgRow.PR_SEQ, lRndvSpIiPpsgRow.SP_VERSION))

        Session.Context.RndvSpIiPpsgRow.Add(lRndvSpIiPpsgRow)
        Return lRndvSpIiPpsgRow
    End Function

    ''' <summary>
    ''' Overload for a row stub. The cell value is read from the stub property that aFieldName
    ''' selects, and the result of the shared create-or-update routine is returned.
    ''' </summary>
    Private Function CreateOrUpdatePpsgCell(aPpsgRow As RndvSpIiPpsgRow, aPpsgRowStub As RnD.BusinessLayer.EF.Stubs.PpsgRowStub, aColumn As RnD.BusinessLayer.Interfaces.Belmebex.Model.PPSGLayoutColumnDTO, aFieldName As String, aHistorySetter As BusinessLayer.EF.IHistorySetter) As Boolean
        Dim lResult As Boolean
        Dim lFilter = BusinessLayer.EF.PPSGPropertyValue.GetPropertyValue(Of RndvSpIiPpsgCell)(aFieldName, aPpsgRowStub)
        lResult = CreateOrUpgradePpsgCellInternal(aPpsgRow, aColumn, aFieldName, lFilter, aHistorySetter)
        Return lResult
    End Function

    Private Function CreateOrUpdatePpsgCell(aPpsgRow As RndvSpIiPpsgRow, aPpsgAttributeStub As RnD.BusinessLayer.EF.Stubs.PPSGAttributeStub, aColumn As RnD.BusinessLayer.Interfaces.Belmebex.Model.PPSGLayoutColumnDTO, aFieldName As String, aHistorySetter As BusinessLayer.EF.IHistorySetter) As Boolean
        Dim lResult As Boolean
        Dim lFilter As New BusinessLayer.EF.Values(Of RndvSpIiPpsgCell)
        ' VALUE is used when it is not null or empty; otherwise VALUE_S is used.
        lFilter.ValueS = If(Not String.IsNullOrEmpty(aPpsgAttributeStub.VALUE), aPpsgAttributeStub.VALUE, aPpsgAttributeStub.VALUE_S)
        ' Special integer and significance formats always keep VALUE_S as the text, even when
        ' VALUE is filled.
        If HasSpecialIntegerFormat(aPpsgAttributeStub) OrElse HasSignificanceFormat(aPpsgAttributeStub) Then
            lFilter.ValueS = aPpsgAttributeStub.VALUE_S
        End If

        ' Numeric values also fill ValueF, parsed with invariant culture. For example, VALUE "2.5"
        ' gives ValueS "2.5" and ValueF 2.5. Non-numeric values leave ValueF unset.
        If IsNumeric(aPpsgAttributeStub.VALUE) Then
            lFilter.ValueF = Double.Parse(aPpsgAttributeStub.VALUE, Globalization.CultureInfo.InvariantCulture)
        End If
        ' The attribute stub is passed on so that formatting for attribute columns can use it.
        lResult = CreateOrUpgradePpsgCellInternal(aPpsgRow, aColumn, aFieldName, lFilter, aHistorySetter, aPpsgAttributeStub)

        Return lResult
    End Function

    ''' <summary>
    ''' Always creates a new cell and never looks for an existing one. The new cell copies the
    ''' source cell's VALUE and VALUE_S and takes the source row's keys, with the given column and
    ''' field name.
    ''' </summary>
    Private Function CreatePpsgCell(aSourcePpsgRow As RndvSpIiPpsgRow, aSourcePpsgCell As RndvSpIiPpsgCell, aColumn As RnD.BusinessLayer.Interfaces.Belmebex.Model.PPSGLayoutColumnDTO, aFieldName As String, aHistorySetter As BusinessLayer.EF.IHistorySetter) As RndvSpIiPpsgCell
        Dim lResult As RndvSpIiPpsgCell
        Dim lFilter As New BusinessLayer.EF.Values(Of RndvSpIiPpsgCell) With {.ValueF = aSourcePpsgCell.VALUE, .ValueS = aSourcePpsgCell.VALUE_S}

        lResult = CreatePpsgCellEntity(aSourcePpsgRow.SP, aSourcePpsgRow.SP_VERSION, aSourcePpsgRow.IC, aSourcePpsgRow.ICNODE, aSourcePpsgRow.IINODE, aSourcePpsgRow.PR_SEQ, aColumn, aFieldName, lFilter, aHistorySetter)
        Return lResult
    End Function

    ''' <summary>
    ''' COL_TP takes the field name, and the LY fields come from the layout column.
    ''' aPpsgAttributeStub is Nothing when the call comes from CreatePpsgCell.
    ''' </summary>
    Private Function CreatePpsgCellEntity(aSp As Decimal, aSpVersion As Decimal, aIc As Decimal, aIcNode As Decimal, aIiNode As Decimal, aPrSeq As Decimal, aColumn As RnD.BusinessLayer.Interfaces.Belmebex.Model.PPSGLayoutColumnDTO, aFieldName As String, aValue As BusinessLayer.EF.Values(Of RndvSpIiPpsgCell), aHistorySetter As BusinessLayer.EF.IHistorySetter, Optional aPpsgAttributeStub As RnD.BusinessLayer.EF.Stubs.PPSGAttributeStub = Nothing) As RndvSpIiPpsgCell
        Dim lRndvSpIiPpsgCell = New RndvSpIiPpsgCell With {.SP = aSp _
                , .SP_VERSION = aSpVersion _
                , .IC = aIc _
                , .ICNODE = aIcNode _
                , .IINODE = aIiNode _
                , .COL_TP = aFieldName _
                , .VALUE = aValue.ValueF _
                , .PR_SEQ = aPrSeq _
                , .LY_DSP_TITLE = aColumn.DISPLAY_TITLE _
                , .LY_SEQ = aColumn.SEQ _
                , .LY = aColumn.LY _
                , .LY_VERSION = aColumn.LY_VERSION}

        ' Only attribute and dynamic attribute columns get an InternalFormat and a localization
        ' delegate; other cells leave both unset.
        If aColumn.IsAttributeField() OrElse aColumn.IsDynamicAttributeField() Then
            lRndvSpIiPpsgCell.InternalFormat = AttributeTranslatorPPSG.GetFormatForAttributes(aColumn, aPpsgAttributeStub, lRndvSpIiPpsgCell)
            lRndvSpIiPpsgCell.AddLanguageInstanceDelegate = AttributeTranslatorPPSG.GetReferenceForLocalizationDelegate()
        End If
        ' VALUE_S is assigned only after InternalFormat and the delegate have been set.
        lRndvSpIiPpsgCell.VALUE_S = aValue.ValueS

        Session.Context.RndvSpIiPpsgCell.Add(lRndvSpIiPpsgCell)

        ' The cell's history entry adds LY_SEQ to the row keys, which tells apart the cells of the
        ' same row by column.
        aHistorySetter.SetAddWhatString(Of RndvSpIiPpsgCell)(lRndvSpIiPpsgCell, GetWhatAdditionalProperties(lRndvSpIiPpsgCell.SP, lRndvSpIiPpsgCell.IC, lRndvSpIiPpsgCell.ICNODE, lRndvSpIiPpsgCell.IINODE, lRndvSpIiPpsgCell.PR_SEQ, lRndvSpIiPpsgCell.SP_VERSION, lRndvSpIiPpsgCell.LY_SEQ))
        Return lRndvSpIiPpsgCell
    End Function

End Class

End Namespace
