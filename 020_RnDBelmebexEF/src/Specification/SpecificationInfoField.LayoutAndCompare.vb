' Keeps a specification info field's assigned documents in step with its DTO, sets up
' bill-of-material header formatting and display width, and compares info fields between two
' specifications. Comparison runs in two stages: CreateMatchingInfoFields pairs original and
' compared fields, and CompareInfoFieldPair or CompareInfoFieldsLazy then compare each pair by
' display type. Component lists go to CompareComponentLists, which pairs components by order
' number. Every comparer comes from CompareObjectsUtils with IgnoreCompareAttribute added, so
' members carrying that attribute are skipped. The BoM layout helpers fall back to the
' definition's default header layout when the field has none.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Diagnostics
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common
Imports RnD.Common.Enums

Namespace Specification
    Partial Public Class SpecificationInfoField
        Inherits InfoFieldBase(Of SpecificationInfoCardRecord, SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord)
        Implements ISpecificationInfoField

        ''' <summary>
        ''' Finds the info item record from the new DTO's parent id, version, info card and node
        ''' numbers, then hands old and new document headers to
        ''' AssignedDocument.UpdateAssignedDocuments and returns its result. When there is no old
        ''' DTO, an empty header list is passed instead of Nothing.
        ''' </summary>
        Public Function UpdateInfoFieldDocuments(aNewInfoFieldDto As InfoFieldDTO, aOldInfoFieldDto As InfoFieldDTO) As Boolean Implements ISpecificationInfoField.UpdateInfoFieldDocuments
            Dim lSpecInfoField = Session.Context.RndvSpIi.FindFast(Session.Context, aNewInfoFieldDto.ParentId, aNewInfoFieldDto.ParentVersion, aNewInfoFieldDto.InfoCard, aNewInfoFieldDto.InfoCardNodeNumber, aNewInfoFieldDto.InfoFieldNodeNumber)
            ' Maps each document kind handled here (components, spreadsheets, BOMs) to its What
            ' value.
            Dim lDocumentsWhat = New Dictionary(Of DocumentsWhatType, What) From {{DocumentsWhatType.Components, What.Document_ComponentListDocument}, {DocumentsWhatType.SpreadSheets, What.Document_SpreadSheetDocument}, {DocumentsWhatType.Boms, What.Document_BomDocument}}
            Dim lColumnsMatchingDict = New Dictionary(Of String, Object)
            ' The only matching column is keyed by the property name IC_SHORT_DESC and holds the
            ' short description of the record's parent info card.
            lColumnsMatchingDict.Add(NameOf(SpecificationInfoCardRecord.IC_SHORT_DESC), lSpecInfoField.RndvSpIc.IC_SHORT_DESC)
            Return AssignedDocument.UpdateAssignedDocuments(aNewInfoFieldDto.DocumentHeaders, If(aOldInfoFieldDto IsNot Nothing, aOldInfoFieldDto.DocumentHeaders, New List(Of DocumentHeaderDTO)), lSpecInfoField, lDocumentsWhat, lColumnsMatchingDict)
        End Function

        <Memoize>
        Private Sub SetFormat(aHeader As BillOfMaterialFullDTO, aFormat As String)
            aHeader.Format = aFormat
            aHeader.StringBaseQuantity = ValueFormatter.FormatResult(aHeader.BaseQuantity, Nothing, aFormat).StringValue
            aHeader.StringMinQuantity = ValueFormatter.FormatResult(aHeader.MinQuantity, Nothing, aFormat).StringValue
            aHeader.StringMaxQuantity = ValueFormatter.FormatResult(aHeader.MaxQuantity, Nothing, aFormat).StringValue
            ' Conversion factor and quantity are nullable; when empty, their strings are set to
            ' Nothing rather than formatted.
            aHeader.StringConversionFactor = If(aHeader.ConversionFactor.HasValue, ValueFormatter.FormatResult(aHeader.ConversionFactor, Nothing, aFormat).StringValue, Nothing)
            aHeader.StringConversionQuantity = If(aHeader.ConversionQuantity.HasValue, ValueFormatter.FormatResult(aHeader.ConversionQuantity, Nothing, aFormat).StringValue, Nothing)
            aHeader.BomItems.ForEach(Sub(aBomItem) aBomItem.StringQuantity = ValueFormatter.FormatResult(aBomItem.Quantity, Nothing, aFormat).StringValue)
        End Sub

        <Memoize>
        Private Function GetBomHeaderLayout(aSpecInfoField As SpecificationInfoItemRecord) As RndvLy
            Dim lHeaderLayout = BoM.GetBomHeaderLayout(aSpecInfoField)

            If lHeaderLayout Is Nothing Then
                lHeaderLayout = BoM.GetDefaultLayoutOfInfoFieldDefinition(aSpecInfoField.RndvIe, LayoutType.BomHeader)
            End If

            GetBomHeaderLayout = lHeaderLayout
        End Function

        Private Function GetBomInfoFieldWidth(aLayoutId As Decimal, aLayoutVersion As Decimal) As Decimal
            ' The width has a floor of 600: a layout width of 450 gives 600, and 820 gives 820.
            Return Math.Max(Layout.GetBomHeaderLayoutWidth(aLayoutId, aLayoutVersion), 600D)
        End Function

        ''' <summary>
        ''' Adds the BoM header layout first and only then reads a layout back, so the lookup runs
        ''' after the add. DSP_LEN is then only ever widened. For example, DSP_LEN 700 with a
        ''' computed width of 600 stays 700, while DSP_LEN 400 becomes 600.
        ''' </summary>
        Private Sub SetBomInfoFieldLayoutAndWidth(aSpecInfoField As SpecificationInfoItemRecord)
            BoM.AddBomHeaderLayout(aSpecInfoField)
            Dim lBomHeaderLayout As RndvLy = GetBomHeaderLayout(aSpecInfoField)
            Dim lBomInfoFieldWidth As Decimal = GetBomInfoFieldWidth(lBomHeaderLayout.LY, lBomHeaderLayout.VERSION)
            aSpecInfoField.DSP_LEN = Math.Max(aSpecInfoField.DSP_LEN, lBomInfoFieldWidth)
        End Sub


        ''' <summary>
        ''' For each compared field, the method tries three matches in order: same ParentVersion,
        ''' then a DisplayTitle that occurs exactly once, then same node number plus title. Every
        ''' matched original is removed from the caller's list, so each original is paired at most
        ''' once and the list passed in is changed. Compared fields with no match are left out.
        ''' Pairs follow the order of the compared list.
        ''' </summary>
        Public Function CreateMatchingInfoFields(aOriginalInfoFields As List(Of InfoFieldFullDTO), aComparedInfoFields As List(Of InfoFieldFullDTO)) As List(Of KeyValuePair(Of InfoFieldFullDTO, InfoFieldFullDTO)) Implements ISpecificationInfoField.CreateMatchingInfoFields
            Dim lMatchingFields As New List(Of KeyValuePair(Of InfoFieldFullDTO, InfoFieldFullDTO))
            For Each lCompareInfoField In aComparedInfoFields
                ' Once every original has been consumed, the remaining compared fields are not
                ' examined.
                If aOriginalInfoFields.Count = 0 Then
                    Exit For
                End If

                ' If several originals share the ParentVersion, the first one wins.
                Dim foundField = aOriginalInfoFields.Where(Function(f) f.ParentVersion = lCompareInfoField.ParentVersion).FirstOrDefault
                If foundField Is Nothing Then
                    Dim matchedByCaption = aOriginalInfoFields.Where(Function(f) f.DisplayTitle = lCompareInfoField.DisplayTitle).ToList
                    If matchedByCaption IsNot Nothing Then
                        If matchedByCaption.Count = 1 Then
                            lMatchingFields.Add(New KeyValuePair(Of InfoFieldFullDTO, InfoFieldFullDTO)(matchedByCaption.First, lCompareInfoField))
                            aOriginalInfoFields.Remove(matchedByCaption.First)
                            Continue For
                        End If

                        ' Reached when the title occurs zero times or more than once. For example,
                        ' two originals titled X at nodes 3 and 5 against a compared X at node 5
                        ' pair with the node-5 original. With no title match this also finds
                        ' nothing.
                        Dim matchedByNodeNumberCaption = aOriginalInfoFields.Where(Function(f) f.InfoFieldNodeNumber = lCompareInfoField.InfoFieldNodeNumber AndAlso f.DisplayTitle = lCompareInfoField.DisplayTitle).FirstOrDefault
                        If matchedByNodeNumberCaption IsNot Nothing Then
                            lMatchingFields.Add(New KeyValuePair(Of InfoFieldFullDTO, InfoFieldFullDTO)(matchedByNodeNumberCaption, lCompareInfoField))
                            aOriginalInfoFields.Remove(matchedByNodeNumberCaption)
                        End If
                    End If
                Else
                    lMatchingFields.Add(New KeyValuePair(Of InfoFieldFullDTO, InfoFieldFullDTO)(foundField, lCompareInfoField))
                    aOriginalInfoFields.Remove(foundField)
                End If
            Next
            Return lMatchingFields
        End Function

        ''' <summary>
        ''' Picks the sub-object to compare from the compared (Value) field's DisplayType. It
        ''' returns the comparer's differences, or an empty list when there are none.
        ''' </summary>
        Friend Function CompareInfoFieldPair(ByRef aInfoFieldsCompareResult As SpecificationInfoFieldCompare, aMatchingInfoFieldPair As KeyValuePair(Of InfoFieldFullDTO, InfoFieldFullDTO)) As List(Of Difference) Implements RnD.BusinessLayer.Interfaces.Common.IComparable.CompareInfoFieldPair
            Dim lDifferences As New List(Of Difference)
            Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO))
            lCompareLogic.Config.AttributesToIgnore.Add(GetType(Common.Attributes.IgnoreCompareAttribute))
            ' Starts as a result with no differences, so the component-count branch, which assigns
            ' no comparison, returns the empty list.
            Dim lComparisonResult = New ComparisonResult(lCompareLogic.Config)

            Select Case aMatchingInfoFieldPair.Value.DisplayType
                Case DisplayType.BillOfMaterial
                    lComparisonResult = lCompareLogic.Compare(aMatchingInfoFieldPair.Key.BillOfMaterial, aMatchingInfoFieldPair.Value.BillOfMaterial)
                Case DisplayType.ParameterProfileGrid
                    lComparisonResult = lCompareLogic.Compare(aMatchingInfoFieldPair.Key.ParameterSpecSetGrid, aMatchingInfoFieldPair.Value.ParameterSpecSetGrid)
                Case DisplayType.SpreadSheet
                    lComparisonResult = lCompareLogic.Compare(aMatchingInfoFieldPair.Key.SpreadSheet, aMatchingInfoFieldPair.Value.SpreadSheet)
                Case DisplayType.ComponentList
                    If aMatchingInfoFieldPair.Key.ComponentList.Components.Count <> aMatchingInfoFieldPair.Value.ComponentList.Components.Count Then
                        ' A count mismatch is reported only through the Difference flag on the
                        ' ByRef result; no individual differences are listed.
                        aInfoFieldsCompareResult.Difference = True
                    Else
                        Return CompareComponentLists(aMatchingInfoFieldPair.Key.ComponentList, aMatchingInfoFieldPair.Value.ComponentList)
                    End If
                Case Else
                    lComparisonResult = lCompareLogic.Compare(aMatchingInfoFieldPair.Key, aMatchingInfoFieldPair.Value)
            End Select


            If lComparisonResult IsNot Nothing AndAlso lComparisonResult.Differences.Any Then
                Return lComparisonResult.Differences
            End If

            Return lDifferences
        End Function

        <Memoize>
        Private Function CompareComponentLists(aOriginalCompList As ComponentListFullDTO, aComparedCompList As ComponentListFullDTO) As List(Of Difference)
            Dim lDifferences As New List(Of Difference)
            Dim lMatchingComponents = aOriginalCompList.Components.Join(aComparedCompList.Components, Function(lOriginalComp) lOriginalComp.OrderNumber, Function(lComparedComp) lComparedComp.OrderNumber, Function(lOriginalComp, lComparedComp) New With {Key .lOriginalComp = lOriginalComp, Key .lComparedComp = lComparedComp}).ToList

            For Each lMatchingComponent In lMatchingComponents
                ' A new comparer is built for each pair, configured like the ones in the callers.
                Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO))
                lCompareLogic.Config.AttributesToIgnore.Add(GetType(Common.Attributes.IgnoreCompareAttribute))
                Dim lComponentCompareResult = lCompareLogic.Compare(lMatchingComponent.lOriginalComp, lMatchingComponent.lComparedComp)

                If lComponentCompareResult.Differences.Any Then
                    For Each lDifference In lComponentCompareResult.Differences
                        lDifferences.Add(lDifference)
                    Next
                End If
            Next

            Return lDifferences
        End Function

        ''' <summary>
        ''' Returns True when any difference exists. Unlike CompareInfoFieldPair, it chooses the
        ''' sub-object by the original field's DisplayType.
        ''' </summary>
        Public Function CompareInfoFieldsLazy(aOriginalInfoField As InfoFieldDTO, aComparedInfoField As InfoFieldDTO) As Boolean Implements RnD.BusinessLayer.Interfaces.Common.IComparable.CompareInfoFieldsLazy
            Dim lCompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(InfoFieldDTO))
            lCompareLogic.Config.AttributesToIgnore.Add(GetType(Common.Attributes.IgnoreCompareAttribute))
            Dim lComparisonResult As ComparisonResult

            Select Case aOriginalInfoField.DisplayType
                Case DisplayType.BillOfMaterial
                    lComparisonResult = lCompareLogic.Compare(aOriginalInfoField.BillOfMaterial, aComparedInfoField.BillOfMaterial)
                Case DisplayType.ParameterProfileGrid
                    lComparisonResult = lCompareLogic.Compare(aOriginalInfoField.ParameterSpecSetGrid, aComparedInfoField.ParameterSpecSetGrid)
                Case DisplayType.SpreadSheet
                    lComparisonResult = lCompareLogic.Compare(aOriginalInfoField.SpreadSheet, aComparedInfoField.SpreadSheet)
                Case DisplayType.ComponentList
                    If aOriginalInfoField.ComponentList.Components.Count <> aComparedInfoField.ComponentList.Components.Count Then
                        ' Different component counts count as a difference at once, without
                        ' comparing individual components.
                        Return True
                    Else
                        ' With equal counts, only components matched by order number are compared.
                        Return CompareComponentLists(aOriginalInfoField.ComponentList, aComparedInfoField.ComponentList).Any
                    End If
                Case Else
                    lComparisonResult = lCompareLogic.Compare(aOriginalInfoField, aComparedInfoField)
            End Select

            Return lComparisonResult.Differences.Any
        End Function
    End Class
End Namespace
