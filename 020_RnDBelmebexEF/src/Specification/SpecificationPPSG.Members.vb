Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Unit
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Specification
    ''' <summary>
    ''' The members of SpecificationPPSG that its other parts call and the base asks for: a
    ''' specification's grid rows read and removed as RequestPPSG does for a request's, keyed by
    ''' specification, version, info card node, info field node and parameter sequence.
    ''' </summary>
    Partial Public Class SpecificationPPSG

        ''' <summary>
        ''' Left empty until the AttributeTranslatorPPSG property first reads it. The cell code uses
        ''' that translator to pick a cell's format and to refresh the value lists of attribute
        ''' cells.
        ''' </summary>
        Private mAttributeTranslatorPPSG As AttributeTranslatorPPSG
        Private mUnitPropertyHandler As UnitPropertyHandler

        ''' <summary>
        ''' Builds the translator on first access, bound to this session and the specification cell
        ''' type, and then reuses that same instance for every later call on this object.
        ''' </summary>
        Private ReadOnly Property AttributeTranslatorPPSG As AttributeTranslatorPPSG
            Get
                If mAttributeTranslatorPPSG Is Nothing Then mAttributeTranslatorPPSG = New AttributeTranslatorPPSG(Session, PPSGCellType.Specification)
                Return mAttributeTranslatorPPSG
            End Get
        End Property

        ''' <summary>
        ''' Uses the same lazy pattern as AttributeTranslatorPPSG. GetAll uses this handler to
        ''' translate each row's unit.
        ''' </summary>
        Private ReadOnly Property UnitPropertyHandler As UnitPropertyHandler
            Get
                If mUnitPropertyHandler Is Nothing Then mUnitPropertyHandler = New UnitPropertyHandler(Session)
                Return mUnitPropertyHandler
            End Get
        End Property

        ''' <summary>
        ''' Returns one DTO per grid row of this specification version, for the grid's info card
        ''' node and info field node. Each DTO is filled from the row's cells, and its attributes
        ''' are the grid's attributes followed by the dynamic attribute cells. aSpecification and
        ''' aSpecificationVersion must both have values, or Value throws.
        ''' </summary>
        Public Function GetAll(aPpsgGrid As PPSGGridFullDTO, aSpecification As Decimal?, aSpecificationVersion As Decimal?, Optional aDownloadValueList As Boolean = True) As IQueryable(Of ParameterPPSGFullDTO)
            Dim lSp = aSpecification.Value, lVersion = aSpecificationVersion.Value
            Dim lIcNode = aPpsgGrid.InfoCardNodeNumber, lIiNode = aPpsgGrid.InfoFieldNodeNumber
            Dim lSpecSets As New List(Of ParameterPPSGFullDTO)
            ' Rows and attributes are each loaded once for the whole grid. Cells are queried once
            ' per row in the loop, so a grid with three rows runs five of these queries.
            Dim lRows = Session.Context.RndvSpIiPpsgRow.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lVersion AndAlso x.ICNODE = lIcNode AndAlso x.IINODE = lIiNode).ToList()
            Dim lAttributes = Session.Context.RndvSpIiPpsgAu.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lVersion AndAlso x.ICNODE = lIcNode AndAlso x.IINODE = lIiNode).ToList()
            For Each lRow In lRows
                Dim lSpecSet As New ParameterPPSGFullDTO()
                ParameterSpecSetAssembler.Map(lRow, lSpecSet)
                ' Overwrites the unit set by the mapper with its translated form.
                lSpecSet.Unit = UnitPropertyHandler.GetTranslatedUnit(lSpecSet.Unit)
                Dim lPrSeq = lRow.PR_SEQ
                Dim lCells = Session.Context.RndvSpIiPpsgCell.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lVersion AndAlso x.ICNODE = lIcNode AndAlso x.IINODE = lIiNode AndAlso x.PR_SEQ = lPrSeq).ToList()
                For Each lCell In lCells
                    ' Applies every cell of the row, attribute cells included, to the DTO's
                    ' properties.
                    SetPropertyValue(lSpecSet, lCell)
                Next
                Dim lAttributeCells = lCells.Where(Function(x) IsAttributeField(x)).ToList()
                ' Builds one DTO for each grid attribute from this row's attribute cells, passing
                ' aDownloadValueList through.
                Dim lAttributeDtos = lAttributes.Select(Function(x) GetAttributeFromCell(lAttributeCells, x, aDownloadValueList)).ToList()
                ' Dynamic attributes come after the static ones. AddDynamicAttributesToList
                ' receives the static list that has already been built.
                lSpecSet.Attributes = lAttributeDtos.Concat(AddDynamicAttributesToList(aPpsgGrid, lSpecSet, lAttributeDtos, lCells.Where(Function(x) IsDynamicAttributeField(x)).ToList()))
                lSpecSets.Add(lSpecSet)
            Next
            ' Sorts by OrderNumber in memory. Later query operators on the result also run in
            ' memory.
            Return lSpecSets.OrderBy(Function(x) x.OrderNumber).AsQueryable()
        End Function

        ''' <summary>
        ''' Only entries that are not new are looked up and removed, together with all cells of
        ''' their row, and each one writes a remove history entry. The parent's id, version and both
        ''' node numbers must have values. Returns True when any row or cell was queued for removal.
        ''' </summary>
        Public Overrides Function DeletePpsgRows(specList As List(Of ParameterPPSGFullDTO), aParent As InfoFieldDTO, aHistorySetter As IHistorySetter) As Boolean
            Dim lSp = aParent.ParentId.Value, lVersion = aParent.ParentVersion.Value
            Dim lIcNode = aParent.InfoCardNodeNumber.Value, lIiNode = aParent.InfoFieldNodeNumber.Value
            Dim lRemovedRows As New List(Of RndvSpIiPpsgRow)
            Dim lRemovedCells As New List(Of RndvSpIiPpsgCell)
            For Each lSpec In specList.Where(Function(x) Not x.IsNewEntity)
                Dim lPrSeq = lSpec.Sequence
                Dim lRow = Session.Context.RndvSpIiPpsgRow.FirstOrDefault(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lVersion AndAlso x.ICNODE = lIcNode AndAlso x.IINODE = lIiNode AndAlso x.PR_SEQ = lPrSeq)
                lRemovedRows.Add(lRow)
                ' Builds the history text before RemoveRange runs, while the row is not yet marked
                ' for removal.
                aHistorySetter.SetRemoveWhatString(lRow, GetWhatAdditionalProperties(lRow.SP, lRow.IC, lRow.ICNODE, lRow.IINODE, lRow.PR_SEQ, lRow.SP_VERSION))
                lRemovedCells.AddRange(Session.Context.RndvSpIiPpsgCell.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lVersion AndAlso x.ICNODE = lIcNode AndAlso x.IINODE = lIiNode AndAlso x.PR_SEQ = lPrSeq).ToList())
            Next
            ' Rows and cells are only marked for deletion here. They are deleted from the database
            ' when the context is saved.
            Session.Context.RndvSpIiPpsgRow.RemoveRange(lRemovedRows)
            Session.Context.RndvSpIiPpsgCell.RemoveRange(lRemovedCells)
            Return lRemovedRows.Any() OrElse lRemovedCells.Any()
        End Function

        ''' <summary>
        ''' The history texts of a grid row or cell: aRq is the specification, aVersion its version.
        ''' </summary>
        Protected Overrides Function GetWhatAdditionalProperties(aRq As Decimal, aIc As Decimal, aIcNode As Decimal, aIiNode As Decimal, aPrSequence As Decimal,
                                                                Optional aVersion As Decimal? = Nothing, Optional aLySequence As Decimal? = Nothing) As Dictionary(Of String, Object)
            Dim lProperties As New Dictionary(Of String, Object)
            ' When no version is given, it becomes 0, so only records with SP_VERSION 0 match.
            Dim lVersion = aVersion.GetValueOrDefault()
            Dim lInfoField = Session.Context.RndvSpIi.FirstOrDefault(Function(x) x.SP = aRq AndAlso x.SP_VERSION = lVersion AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode)
            ' The info field's descriptions are added only when the stored field is found.
            If lInfoField IsNot Nothing Then
                lProperties.Add("II_SHORT_DESC", lInfoField.II_SHORT_DESC)
                lProperties.Add("DSP_TITLE", lInfoField.DSP_TITLE)
            End If
            Dim lRowMatch As Func(Of RndvSpIiPpsgRow, Boolean) = Function(x) x.SP = aRq AndAlso x.SP_VERSION = lVersion AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSequence
            Dim lRow = Session.Context.RndvSpIiPpsgRow.Where(Function(x) x.SP = aRq AndAlso x.SP_VERSION = lVersion AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSequence).FirstOrDefault()
            ' Falls back to tracked entities, so a row added but not yet saved still gives its
            ' SHORT_DESC. PR_SEQ is added only on this path, and its value is Nothing when neither
            ' lookup finds the row.
            If lRow Is Nothing Then
                lRow = Session.Context.RndvSpIiPpsgRow.Local.FirstOrDefault(lRowMatch)
                lProperties.Add("PR_SEQ", lRow?.PR_SEQ.ToString())
            End If
            If lRow IsNot Nothing Then lProperties.Add("SHORT_DESC", lRow.SHORT_DESC)
            ' Cell texts are added only when a layout sequence is given. The cell is looked up in
            ' the store first and in tracked entities second.
            If aLySequence.HasValue Then
                Dim lLySeq = aLySequence.Value
                Dim lCell = Session.Context.RndvSpIiPpsgCell.Where(Function(x) x.SP = aRq AndAlso x.SP_VERSION = lVersion AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSequence AndAlso x.LY_SEQ = lLySeq).FirstOrDefault()
                If lCell Is Nothing Then lCell = Session.Context.RndvSpIiPpsgCell.Local.FirstOrDefault(Function(x) x.SP = aRq AndAlso x.SP_VERSION = lVersion AndAlso x.IC = aIc AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode AndAlso x.PR_SEQ = aPrSequence AndAlso x.LY_SEQ = lLySeq)
                If lCell IsNot Nothing Then
                    lProperties.Add("LY_DSP_TITLE", lCell.LY_DSP_TITLE)
                    ' Exactly one value key is added: VALUE as a string when the numeric value is
                    ' set, otherwise VALUE_S.
                    If lCell.VALUE.HasValue Then lProperties.Add("VALUE", lCell.VALUE.Value.ToString()) Else lProperties.Add("VALUE_S", lCell.VALUE_S)
                End If
            End If
            Return lProperties
        End Function

    End Class
End Namespace
