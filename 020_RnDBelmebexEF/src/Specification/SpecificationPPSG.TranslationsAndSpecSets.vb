' Part of the specification PPSG info field class: copies per-language cell translations between
' cells, saves edited parameter values back onto a PPSG row, and builds rows from linked spec sets
' or from an info field definition. Every path that builds or changes a row ends in the inherited
' CreateOrUpdatePpsgRow, with a different history setter for each path. All reads and writes go
' through the shared Session.Context, so new entities are only queued there until the context is
' saved elsewhere.
Option Strict Off
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports PostSharp.Extensibility
Imports RnD.BusinessLayer.[Interfaces]
Imports RnD.BusinessLayer.[Interfaces].Belmebex.Model
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.[Interfaces].Model
Imports RnD.Common.Enums
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Common
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base

Namespace Specification

    Partial Public Class SpecificationPPSG
        Inherits PPSGInfoFieldBase(Of SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord, RndvSpIiPpsgAu, RndvSpIiPpsgRow, SpPpsgRowStub)
        Implements ISpecificationPPSG

#Region "Private Properties"

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Makes the target cell's translations match the source cell's. For each source language,
        ''' it overwrites the target's value or adds a new translation row under the target cell's
        ''' keys.
        ''' </summary>
        Private Sub MergeTranslationsForCells(aTargetCell As RndvSpIiPpsgCell, aSourceCell As RndvSpIiPpsgCell)
            ' This Where runs against the DbSet, so source translations come from the database,
            ' matched on the full seven-part cell key.
            Dim lExistingNewTranslations As List(Of RndvSpIiPpsgCellLang) = Session.Context.RndvSpIiPpsgCellLang.Where(Function(x) x.SP = aSourceCell.SP AndAlso x.SP_VERSION = aSourceCell.SP_VERSION AndAlso x.IC = aSourceCell.IC AndAlso x.ICNODE = aSourceCell.ICNODE AndAlso x.IINODE = aSourceCell.IINODE AndAlso
                                                                                x.PR_SEQ = aSourceCell.PR_SEQ AndAlso x.LY_SEQ = aSourceCell.LY_SEQ).ToList()
            ' Target translations are read from Local, so only rows already tracked by the context
            ' can be matched; translations that exist only in the database are not found here.
            Dim lNewTranslationsList As List(Of RndvSpIiPpsgCellLang) = Session.Context.RndvSpIiPpsgCellLang.Local.
                Where(Function(x) x.SP = aTargetCell.SP AndAlso
                    x.SP_VERSION = aTargetCell.SP_VERSION AndAlso
                    x.IC = aTargetCell.IC AndAlso
                    x.ICNODE = aTargetCell.ICNODE AndAlso
                    x.IINODE = aTargetCell.IINODE AndAlso
                    x.PR_SEQ = aTargetCell.PR_SEQ AndAlso
                    x.LY_SEQ = aTargetCell.LY_SEQ).ToList()


            Dim lNewlyCreatedCellLanguages As New List(Of RndvSpIiPpsgCellLang)

            ' Rows created in this loop are not added to lNewTranslationsList, so later source
            ' rows are matched only against the target rows that existed before the call.
            For Each lExistingTranslation As RndvSpIiPpsgCellLang In lExistingNewTranslations
                Dim lCorrespondingNewTranslation As RndvSpIiPpsgCellLang = GetCorrespondingNewTranslation(lExistingTranslation, lNewTranslationsList)
                If lCorrespondingNewTranslation IsNot Nothing Then
                    ' The value is assigned only when it differs, so unchanged translations are
                    ' not modified on the tracked entity.
                    If lCorrespondingNewTranslation.VALUE_S <> lExistingTranslation.VALUE_S Then
                        lCorrespondingNewTranslation.VALUE_S = lExistingTranslation.VALUE_S
                    End If
                Else
                    ' The new row takes its key from the target cell and its language and value
                    ' from the source translation.
                    Dim lNewTranslationCellLanguage = New RndvSpIiPpsgCellLang With {
                        .SP = aTargetCell.SP,
                        .SP_VERSION = aTargetCell.SP_VERSION,
                        .IC = aTargetCell.IC,
                        .ICNODE = aTargetCell.ICNODE,
                        .IINODE = aTargetCell.IINODE,
                        .PR_SEQ = aTargetCell.PR_SEQ,
                        .LY_SEQ = aTargetCell.LY_SEQ,
                        .LANG_ID = lExistingTranslation.LANG_ID,
                        .VALUE_S = lExistingTranslation.VALUE_S
                    }
                    lNewlyCreatedCellLanguages.Add(lNewTranslationCellLanguage)
                End If
            Next

            ' Queues every new row for insertion in one call after the loop; nothing is written
            ' until the context is saved. An empty list adds nothing.
            Session.Context.RndvSpIiPpsgCellLang.AddRange(lNewlyCreatedCellLanguages)
        End Sub

        ''' <summary>
        ''' Linear search on LANG_ID that returns the first match, or Nothing when no translation
        ''' shares the language.
        ''' </summary>
        Private Function GetCorrespondingNewTranslation(aOldtranslation As RndvSpIiPpsgCellLang, aNewTranslations As IEnumerable(Of RndvSpIiPpsgCellLang)) As RndvSpIiPpsgCellLang
            For Each lIncommingTranslation As RndvSpIiPpsgCellLang In aNewTranslations
                If aOldtranslation.LANG_ID = lIncommingTranslation.LANG_ID Then
                    Return lIncommingTranslation
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Loads the dynamic attribute configuration only when the passed list is Nothing; an empty
        ''' list is returned as is. The parameter is ByVal, so the caller must keep the return value
        ''' to avoid reloading. IP_VERSION.Value throws if the info card has no version.
        ''' </summary>
        Private Function GetPossibleAttributesForThisParam(aPossibleDynamicAttributesForThisParam As List(Of Decimal), aTargetRow As RndvSpIiPpsgRow, aTargetInfoFieldEntity As SpecificationInfoItemRecord, aTargetInfoCardEntity As SpecificationInfoCardRecord, aLayoutField As PPSGLayoutColumnDTO) As List(Of Decimal)
            If aPossibleDynamicAttributesForThisParam Is Nothing Then
                aPossibleDynamicAttributesForThisParam = DynamicAttributeUtils.GetInfoFieldDynamicAttributeConfigurationsForParameter(Session, aTargetInfoCardEntity.IC, aTargetInfoCardEntity.IP_VERSION.Value, aTargetInfoFieldEntity.II, aTargetRow.PR, aTargetRow.PR_SEQ, aLayoutField.LY)
            End If
            Return aPossibleDynamicAttributesForThisParam
        End Function

        ''' <summary>
        ''' Returns the text after the last underscore of COL_TP, for example "AU_5" gives "5". A
        ''' value without an underscore is returned whole.
        ''' </summary>
        Private Shared Function GetAttributeIdFromAttributeCell(aSourceCell As RndvSpIiPpsgCell) As String
            Return aSourceCell.COL_TP.Split("_").Last
        End Function


#End Region

#Region "INTERFACE"

        Public Sub SaveToSpecificationParameter(aRow As RndvSpIiPpsgRow, aParams As List(Of KeyValuePair(Of String, Double?))) Implements ISpecificationPPSG.SaveToSpecificationParameter
            ' Layout columns are looked up from the row's own specification, version and node
            ' keys.
            Dim lLayoutFields As List(Of PPSGLayoutColumnDTO) = GetPpsgLayoutFields(aRow.SP, aRow.SP_VERSION, aRow.ICNODE, aRow.IINODE)
            Dim lTargetStub As SpPpsgRowStub = ParameterSpecSetAssembler.MapToStub(aRow)
            For Each lParameter In aParams
                ' Each key names the stub property that receives the value; a Nothing value passes
                ' through unchanged.
                SetPropertyValue(lTargetStub, lParameter.Key, lParameter.Value)
            Next
            ' No attribute stubs are passed, and the history setter marks this as an update of an
            ' existing row.
            CreateOrUpdatePpsgRow(lTargetStub, New List(Of PPSGAttributeStub), lLayoutFields, New UpdatePpsgRowHistorySetter(Session))
        End Sub

#End Region


#Region "Overrides"

        Protected Overrides Sub AddAttributes(aAttributeList As List(Of RndvSpIiPpsgAu))
            ' Only queues the attributes in the context; they are saved later together with the
            ' rest of the context.
            Session.Context.RndvSpIiPpsgAu.AddRange(aAttributeList)
        End Sub


        Protected Overrides Sub CreateSpecSetBasedOnLink(aInfoField As SpecificationInfoItemRecord, aSpecSets As IQueryable(Of RndvIpIePs), aLayoutFields As List(Of PPSGLayoutColumnDTO), aPpPrs As List(Of RndvPpPr))
            ' Enumerating the IQueryable runs the query. Only info-field-level spec sets produce
            ' rows; the others are skipped.
            For Each lSpecEntity As RndvIpIePs In aSpecSets
                If lSpecEntity.FREQ_TP = FrequencyType.INFOFIELD_LEVEL Then
                    Dim lSelectedPrEntity As RndvPr = (New NavigableRndvIpIePs(Session, lSpecEntity, True)).RndvPr
                    ' Matches on both PR and PR_VERSION. If no entry in aPpPrs matches, Nothing is
                    ' passed on to the assembler.
                    Dim lInfoFieldPp As RndvPpPr = aPpPrs.FirstOrDefault(Function(x) x.PR = lSelectedPrEntity.PR AndAlso x.PR_VERSION = lSelectedPrEntity.PR_VERSION)
                    Dim lNewSpecSetStub = ParameterSpecSetAssembler.Map(aInfoField, lSpecEntity, lSelectedPrEntity, lSpecEntity.PR_SEQ, lInfoFieldPp)
                    Dim lAttributeStubs As List(Of PPSGAttributeStub) = ParameterAttributeAssembler.Map(lSpecEntity.RndvIpIePsAu.ToList)
                    ' Rows built from links use NewRowHistorySetter, unlike the update path in
                    ' SaveToSpecificationParameter.
                    CreateOrUpdatePpsgRow(lNewSpecSetStub, lAttributeStubs, aLayoutFields, NewRowHistorySetter)
                End If
            Next
        End Sub

        Protected Overrides Sub CreateSpecBasedOnInfoFieldDefinition(aSpecs As List(Of ParameterPPSGFullDTO), aLayoutFields As List(Of PPSGLayoutColumnDTO), aInfoField As SpecificationInfoItemRecord, aParamSequence As Integer)
            For Each lSpecEntity As ParameterPPSGFullDTO In aSpecs
                If lSpecEntity.FrequencyType = FrequencyType.INFOFIELD_LEVEL Then
                    CreateSpecBasedOnConfigPpsgRow(lSpecEntity, aLayoutFields, aInfoField, aParamSequence)
                    ' Only rows that are created consume a sequence number. For example, starting
                    ' at 3 with three info-field-level specs, the rows get 3, 4 and 5. The
                    ' parameter is ByVal, so the caller's counter is unchanged.
                    aParamSequence += 1
                End If
            Next
        End Sub

#End Region

    End Class

End Namespace
