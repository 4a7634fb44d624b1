' Provides the specification-level operations of the PPSG parameter grid on top of a generic base
' class. It finds the layout used by an info item, copies a parameter row under a new parent, and
' merges specification-set cell values into a target row. The layout lookup checks entities
' already tracked by the context before querying the database. New rows and cells are built by
' base-class factories with history setters, and source rows are mapped to stubs by an assembler
' created on first use.
#Region "Imports"

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports System.Data.Entity
Imports PostSharp.Patterns.Diagnostics
Imports PostSharp.Aspects
Imports PostSharp.Extensibility
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common

#End Region

Namespace Specification
    Partial Public Class SpecificationPPSG
        Inherits PPSGInfoFieldBase(Of SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord, RndvSpIiPpsgAu, RndvSpIiPpsgRow, SpPpsgRowStub)
        Implements ISpecificationPPSG

        ''' <summary>
        ''' Backing field for the ParameterSpecSetAssembler property; stays Nothing until that
        ''' property is first read.
        ''' </summary>
        Private mParameterSpecSetAssembler As ParameterSpecSetAssembler

        Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private ReadOnly Property ParameterSpecSetAssembler As ParameterSpecSetAssembler
            Get
                ' Created on first access and then reused for the life of this instance.
                If mParameterSpecSetAssembler Is Nothing Then mParameterSpecSetAssembler = New ParameterSpecSetAssembler()
                Return mParameterSpecSetAssembler
            End Get
        End Property

#Region "Methods"

        ''' <summary>
        ''' Returns the list of the Info Fields used by the Layout specific for PPSG usage (Specification, Family and SetSubSet) 
        ''' </summary> 
        ''' <returns>the list of the Layout</returns>
        <Log>
        Public Overrides Function GetPpsgLayoutFields(aEntityId As Decimal, aEntityVersion As Nullable(Of Decimal), aIcNode As Decimal, aIiNode As Decimal) As List(Of PPSGLayoutColumnDTO)
            Dim lIiLy As SpecificationInfoItemLayoutRecord = Nothing
            ' Searches the context's Local cache first, so layouts added or changed in the current
            ' unit of work but not yet saved are found. aEntityVersion must have a value, because
            ' .Value throws InvalidOperationException on Nothing.
            lIiLy = Session.Context.RndvSpIiLy.Local.FirstOrDefault(Function(x) x.SP = aEntityId AndAlso x.SP_VERSION = aEntityVersion.Value AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode)
            If lIiLy Is Nothing Then
                ' Queries the database only when the tracked entities hold no matching layout
                ' record.
                lIiLy = Session.Context.RndvSpIiLy.FirstOrDefault(Function(x) x.SP = aEntityId AndAlso x.SP_VERSION = aEntityVersion.Value AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode)
            End If
            If lIiLy Is Nothing Then
                Throw New BusinessException(GetTranslatedException("LayoutNotFound"))
            End If
            ' A LY_VERSION of -1 is handled like a missing record and raises the same
            ' LayoutNotFound error.
            If lIiLy.LY_VERSION = -1 Then
                Throw New BusinessException(GetTranslatedException("LayoutNotFound"))
            End If
            ' The info item record only names the layout; the columns come from GetLayoutFields
            ' for that layout id and version.
            Return GetLayoutFields(lIiLy.LY, lIiLy.LY_VERSION)
        End Function

        <Log>
        Public Function CreatePpsgRow(aSourceRow As RndvSpIiPpsgRow, aTargetParent As SpecificationInfoItemRecord, aParameterVersion As Nullable(Of Decimal), aRowHistorySetter As IHistorySetter) As RndvSpIiPpsgRow
            ' The stub starts as a mapped copy of the source row; the key fields below then move
            ' it under the target info item.
            Dim lNewPpsgRowStub As SpPpsgRowStub = ParameterSpecSetAssembler.MapToStub(aSourceRow)
            lNewPpsgRowStub.SP = aTargetParent.SP
            lNewPpsgRowStub.SP_VERSION = aTargetParent.SP_VERSION
            lNewPpsgRowStub.IC = aTargetParent.IC
            lNewPpsgRowStub.ICNODE = aTargetParent.ICNODE
            lNewPpsgRowStub.IINODE = aTargetParent.IINODE
            ' An explicit parameter version wins. For example, aParameterVersion = 3 gives
            ' PR_VERSION 3, while Nothing keeps the source row's PR_VERSION.
            lNewPpsgRowStub.PR_VERSION = If(aParameterVersion.HasValue, aParameterVersion.Value, aSourceRow.PR_VERSION)
            Return CreatePpsgRowEntity(lNewPpsgRowStub, aRowHistorySetter)
        End Function

        ''' <summary>
        ''' Scan the lists of Parameter grid cells and fill them by taking the not Null values
        ''' getting the not null values coming from the Specification Set Parameters
        ''' </summary>
        ''' <param name="aTargetRow">the Parameter row targeted for the Create panel.</param>
        ''' <param name="aSourceCells">the list of Specification Set Parameters (with not Null value).</param>
        ''' <param name="aTargetCells">the list of Parameter Create dialog cells with the value Null.</param>
        ''' <param name="aLayoutFields">the list of the Layout Info Fields.</param>
        <Log>
        Public Function MergeSpecSetCellValues(aTargetRow As RndvSpIiPpsgRow, aSourceCells As List(Of RndvSpIiPpsgCell),
                                        aTargetCells As List(Of RndvSpIiPpsgCell),
                                        aLayoutFields As List(Of PPSGLayoutColumnDTO),
                                        aTargetInfoFieldEntity As SpecificationInfoItemRecord, aTargetInfoCardEntity As SpecificationInfoCardRecord) As List(Of RndvSpIiPpsgCell)
            ' Starts as Nothing. Each dynamic-attribute cell passes the current list to
            ' GetPossibleAttributesForThisParam and stores the list it returns.
            Dim lDynAttOrdNos As List(Of Decimal) = Nothing
            ' Collects only newly created cells. Target cells matched in the first loop are
            ' updated in place and are not added here.
            Dim lResults As New List(Of RndvSpIiPpsgCell)
            For Each lTargetCell In aTargetCells
                ' Each target cell is paired with the first source cell that has the same COL_TP.
                Dim lTargetFound As RndvSpIiPpsgCell = aSourceCells.FirstOrDefault(Function(x) x.COL_TP = lTargetCell.COL_TP)
                If lTargetFound Is Nothing = False Then
                    ' VALUE is always copied from the matched source cell, while VALUE_S is copied
                    ' only when it differs.
                    lTargetCell.VALUE = lTargetFound.VALUE
                    Dim lIsValueSMainChanged As Boolean = lTargetCell.VALUE_S <> lTargetFound.VALUE_S
                    If lIsValueSMainChanged Then
                        lTargetCell.VALUE_S = lTargetFound.VALUE_S
                        ' For attribute and dynamic-attribute cells, a changed VALUE_S also
                        ' updates the main value held for languages other than the default.
                        If (IsDynamicAttributeField(lTargetFound) OrElse IsAttributeField(lTargetFound)) Then
                            AttributeTranslatorPPSG.SetValueMainForOtherLangThanDefault(lTargetCell, lTargetFound.VALUE_S_MAIN)
                        End If
                    End If
                    MergeTranslationsForCells(lTargetCell, lTargetFound)
                    ' Removes the matched cell from the caller's list, so after this loop
                    ' aSourceCells holds only source cells with no target counterpart.
                    aSourceCells.Remove(lTargetFound)
                End If
            Next
            ' Second pass: each leftover source cell becomes a new cell, but only if the target
            ' layout has a matching column.
            For Each lSourceCempCell In aSourceCells
                Dim lIsCloneablePPSGCell As Boolean = True
                Dim lLayoutField As PPSGLayoutColumnDTO
                If IsAttributeField(lSourceCempCell) Then
                    Dim lAttributeId As Decimal = GetAttributeIdFromAttributeCell(lSourceCempCell)
                    ' Attribute cells are matched to a layout column by attribute id rather than
                    ' by COL_TP.
                    lLayoutField = aLayoutFields.FirstOrDefault(Function(x) x.IsAttributeField AndAlso x.GetAttributeIdFromLayout = lAttributeId)
                ElseIf IsDynamicAttributeField(lSourceCempCell) Then
                    Dim lOrdNo As Decimal = GetDynamicAttributeOrderNumber(lSourceCempCell)
                    ' Dynamic-attribute cells are matched by order number. The cell is kept only
                    ' if its dynamic attribute id is in the list of attributes possible for this
                    ' parameter.
                    lLayoutField = aLayoutFields.FirstOrDefault(Function(x) x.IsDynamicAttributeField AndAlso x.GetDynamicAttributeOrderNumber = lOrdNo)
                    lDynAttOrdNos = GetPossibleAttributesForThisParam(lDynAttOrdNos, aTargetRow, aTargetInfoFieldEntity, aTargetInfoCardEntity, lLayoutField)
                    lIsCloneablePPSGCell = lDynAttOrdNos.Contains(GetDynamicAttributeId(lSourceCempCell))
                Else
                    ' All other cells are matched by COL_TP, considering only columns that are
                    ' neither attribute nor dynamic-attribute fields.
                    lLayoutField = aLayoutFields.FirstOrDefault(Function(x) x.IsAttributeField = False AndAlso x.IsDynamicAttributeField = False AndAlso x.COL_TP = lSourceCempCell.COL_TP)
                End If
                ' Cells without a matching layout column, or with a disallowed dynamic attribute,
                ' are dropped silently.
                If lIsCloneablePPSGCell AndAlso lLayoutField Is Nothing = False Then
                    ' Each new cell gets its own NewPpsgCellHistorySetter built on the current
                    ' session.
                    Dim lPpsgCell As RndvSpIiPpsgCell = CreatePpsgCell(aTargetRow, lSourceCempCell, lLayoutField, lSourceCempCell.COL_TP, New NewPpsgCellHistorySetter(Session))
                    If IsDynamicAttributeField(lSourceCempCell) OrElse IsAttributeField(lSourceCempCell) Then
                        AttributeTranslatorPPSG.SetValueMainForOtherLangThanDefault(lPpsgCell, lSourceCempCell.VALUE_S_MAIN)
                    End If
                    lResults.Add(lPpsgCell)
                    If IsAttributeField(lSourceCempCell) OrElse IsDynamicAttributeField(lSourceCempCell) Then
                        ' the translations were not merged with above calls. This handles the case of these "new cells not present in lTargetCell
                        ' because involves attribute fields that are visible in the layout of PARAMREF.LY,PARAMREF.LY_VERSION but not in PpsgRow.Ly, PpsgRow.LyVersion
                        ' and we want to make the translations available (to display in full text mode...)
                        MergeTranslationsForCells(lPpsgCell, lSourceCempCell)
                    End If
                End If
            Next
            ' The returned list contains only new cells. The changes to aTargetCells and
            ' aSourceCells are visible to the caller through the lists it passed in.
            Return lResults
        End Function

#End Region

    End Class

End Namespace
