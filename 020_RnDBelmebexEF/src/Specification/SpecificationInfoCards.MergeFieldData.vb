' Merges one specification's info cards and info fields into another. Card and simple field
' properties are copied by reflection, skipping protected targets, and the new values are mirrored
' into the caller's DTOs. Spreadsheet fields are merged only when both specs have a spreadsheet
' for the node. Parameter grid rows are paired by sequence, then by parameter. Unmatched source
' rows are created on the target when it has a definition for them, and leftover target rows are
' kept after the others. Sequences and order numbers are then recomputed over the combined list.
Imports System.Data.Entity
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utils
Imports RnD.Belmebex.EF.ParameterSpecSet
Imports RnD.Belmebex.EF.Specification
Imports RnD.Belmebex.EF.Specification.Utils
Imports RnD.Model.EF

Namespace Specification

    Partial Public Class SpecificationInfoCards
        Inherits InfoCardBase
        Implements ISpecificationInfoCards

        Private Sub MergeSpreadSheetData(aSourceSpecId As Decimal, aSourceSpecVersion As Decimal, aSourceInfoField As SpecificationInfoItemRecord, aTargetInfoField As SpecificationInfoItemRecord, aTargetSpecProvider As ISpecificationDetailsProvider, aTargetInfoFieldDto As InfoFieldDTO)
            ' SingleOrDefault returns Nothing when no row matches and throws when more than one
            ' row matches the spec, version and both node keys.
            Dim sourceSpreadSheet = Session.Context.RndvSpIiSpreadSheet.SingleOrDefault(Function(x) x.SP = aSourceSpecId AndAlso x.SP_VERSION = aSourceSpecVersion AndAlso x.ICNODE = aSourceInfoField.ICNODE AndAlso x.IINODE = aSourceInfoField.IINODE)
            Dim targetSpreadSheet = aTargetSpecProvider.SpreadsheetEntityOf(aTargetInfoField.ICNODE, aTargetInfoField.IINODE)
            ' Nothing is merged when either side lacks a spreadsheet.
            If (targetSpreadSheet IsNot Nothing) AndAlso (sourceSpreadSheet IsNot Nothing) Then
                SpreadSheetInfoField.MergeSpreadSheet(sourceSpreadSheet.RndvSpreadSheet, targetSpreadSheet, False, True)
            End If
        End Sub

        Private Sub MergeSimpleInfoFieldValues(aSource As SpecificationInfoItemRecord, aTarget As SpecificationInfoItemRecord, aTargetDto As InfoFieldFullDTO)
            ' A protected target keeps a non-empty value; a protected but empty target is still
            ' filled.
            If ((aTarget.IS_PROTECTED = ThreeState.Yes) AndAlso Not String.IsNullOrEmpty(aTarget.IIVALUE)) Then
                Return
            End If
            Dim targetType As Type = aTarget.[GetType]()
            Dim mappedProperties = aSource.LocalizablePropertyNameMapping.Select(Function(x) x.Key)

            ' A property is copied only if it is a key of the source's localizable mapping and
            ' carries MappedField; its value is read from the source through the target's
            ' PropertyInfo.
            For Each lTargetPropertyInfo In targetType.GetProperties().Where(Function(x) mappedProperties.Contains(x) AndAlso x.GetCustomAttributes(Of MappedField)().Any)
                lTargetPropertyInfo.SetValue(aTarget, lTargetPropertyInfo.GetValue(aSource))
            Next
            ' IIVALUEF is copied whether or not the mapping covers it.
            aTarget.IIVALUEF = aSource.IIVALUEF
            aTargetDto.InfoFieldValue = aSource.IIVALUE
            aTargetDto.InfoFieldValueF = aSource.IIVALUEF
            aTargetDto.DisplayTitle = aSource.DSP_TITLE
        End Sub

        Private Sub MergeInfoCardStandardProperties(aSource As SpecificationInfoCardRecord, aTarget As SpecificationInfoCardRecord, aTargetDto As InfoCardFullDTO)
            ' Unlike info fields, any protected card is skipped, whatever its content.
            If aTarget.IS_PROTECTED = ThreeState.Yes Then
                Return
            End If
            Dim targetType As Type = aTarget.[GetType]()
            Dim mappedProperties = aSource.LocalizablePropertyNameMapping.Select(Function(x) x.Key)

            For Each lTargetPropertyInfo In targetType.GetProperties().Where(Function(x) mappedProperties.Contains(x) AndAlso x.GetCustomAttributes(Of MappedField)().Any)
                lTargetPropertyInfo.SetValue(aTarget, lTargetPropertyInfo.GetValue(aSource))
            Next
            aTarget.UseConfigurationalLanguageData = False
            aTargetDto.Description = aSource.DESCRIPTION
            aTargetDto.DisplayTitle = aSource.DSP_TITLE
        End Sub

        Public Sub MergePpsgInfoFieldData(aSourceParams As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))), aTargetParams As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))), aTargetInfoFieldEntity As SpecificationInfoItemRecord, aTargetInfoCardEntity As SpecificationInfoCardRecord, aLayoutFields As List(Of PPSGLayoutColumnDTO))
            Dim mergedParams = New List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell)))
            ' Parameters available to the target info field, found from its IC, ICNODE, II,
            ' IINODE, SP and SP_VERSION; used only to find definitions for source rows with no
            ' counterpart.
            Dim allTargetParams = InfoFieldPPSG.GetParametersForSpecsGridOpSide(aTargetInfoFieldEntity.IC, aTargetInfoFieldEntity.ICNODE, aTargetInfoFieldEntity.II,
            aTargetInfoFieldEntity.IINODE, aTargetInfoFieldEntity.SP, aTargetInfoFieldEntity.SP_VERSION)


            For Each param In aSourceParams
                Dim lParam = param
                ' Pairing by PR_SEQ takes precedence over pairing by PR.
                If aTargetParams.Any(Function(x) x.Key.PR_SEQ = lParam.Key.PR_SEQ) Then

                    Dim similarParam = aTargetParams.FirstOrDefault(Function(x) x.Key.PR_SEQ = lParam.Key.PR_SEQ)
                    ' Removing the paired row keeps it from being paired twice and leaves only
                    ' unpaired target rows for the append after the loop.
                    aTargetParams.Remove(similarParam)
                    MergeParams(param, similarParam, aTargetInfoFieldEntity, aTargetInfoCardEntity, aLayoutFields)
                    mergedParams.Add(similarParam)

                ElseIf aTargetParams.Any(Function(x) x.Key.PR = lParam.Key.PR) Then
                    ' Among target rows with the same PR, the lowest ORDER_NUMBER wins, with a
                    ' missing number counted as 0; e.g. rows ordered 2 and 1 give the row ordered
                    ' 1.
                    Dim similarParam = aTargetParams.OrderBy(Function(x) x.Key.ORDER_NUMBER.GetValueOrDefault()).FirstOrDefault(Function(x) x.Key.PR = lParam.Key.PR)
                    aTargetParams.Remove(similarParam)
                    MergeParams(param, similarParam, aTargetInfoFieldEntity, aTargetInfoCardEntity, aLayoutFields)
                    mergedParams.Add(similarParam)

                Else
                    'Add param from source
                    Dim newParam As KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))
                    ' A source row whose PR has no definition on the target is dropped.
                    Dim foundTargetParamDefinition = allTargetParams.FirstOrDefault(Function(x) x.ParameterDefinition.Value = lParam.Key.PR)
                    If foundTargetParamDefinition IsNot Nothing Then
                        'Add new parameter... 
                        'Need to reset a frequency of the parameter dto to prevent possible no-latest paras creation
                        lParam.Key.FREQ_TP = FrequencyType.Latest
                        ' The FREQ_TP change above is made on the source row object itself before
                        ' it is used as the template for the new target row.
                        Dim targetCopy = PPSG.CreatePpsgRow(lParam.Key, aTargetInfoFieldEntity, foundTargetParamDefinition.ParameterDefinitionVersion, New NewPpsgRowHistorySetter())
                        ' The existing-cell list is empty, so the new row's cells come only from
                        ' the source cells and the layout columns.
                        Dim newCells As List(Of RndvSpIiPpsgCell) = PPSG.MergeSpecSetCellValues(targetCopy, lParam.Value, New List(Of RndvSpIiPpsgCell)(), aLayoutFields, aTargetInfoFieldEntity, aTargetInfoCardEntity)
                        newParam = New KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))(targetCopy, newCells)

                        mergedParams.Add(newParam)
                    End If
                End If
            Next
            ' For example, source PR_SEQ 1, 2 and 3 against target PR_SEQ 1 and 5: row 1 pairs
            ' with row 1, and unpaired target row 5 ends up last.
            mergedParams.AddRange(aTargetParams) 'Parameters from the target spec which were missed at the source
            ' Sequences are fixed before order numbers are assigned from the merged list's order.
            FixManualSequences(mergedParams)
            UpdateParametersOrderNumber(mergedParams)
        End Sub

    End Class
End Namespace
