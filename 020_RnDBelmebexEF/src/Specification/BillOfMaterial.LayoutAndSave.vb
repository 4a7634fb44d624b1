' Keeps a bill of material's header layout link, its header row and its item rows in step with
' incoming DTOs, working on entities tracked by Session.Context. The layout part repoints a target
' info field's layout record to the source field's header layout at that layout's active version,
' and it can also queue a brand-new layout link. Saving routes a header to update-or-create when
' it carries a location and to deletion when it does not. Items are saved only when a deep
' comparison finds differences, and saving pairs new items with old ones by item number. Whatever
' old items stay unpaired are handed on for removal.
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces.Attributes
Imports RnD.Model.EF
Imports AttributeType = RnD.BusinessLayer.Interfaces.Model.AttributeType

Namespace Specification
    Partial Public Class BillOfMaterial
        Inherits BusinessObject
        Implements IBillOfMaterial

#Region "Layout Update"

        Public Sub UpdateBomHeaderLayoutToCurrentVerion(aSourceInfoField As SpecificationInfoItemRecord,
                                                        aTargetInfoField As SpecificationInfoItemRecord) Implements IBillOfMaterial.UpdateBomHeaderLayoutToCurrentVerion


            ' Reads the layout link of the target field by specification, version and node keys
            ' only, so when several links match, the first one returned is used.
            Dim lTargetInfo = Session.Context.RndvSpIiLy.FirstOrDefault(Function(x) x.SP = aTargetInfoField.SP AndAlso x.SP_VERSION = aTargetInfoField.SP_VERSION AndAlso x.ICNODE = aTargetInfoField.ICNODE AndAlso x.IINODE = aTargetInfoField.IINODE)
            Dim lLayout = GetBomHeaderLayout(aSourceInfoField)
            ' When the source field has no header layout, the target link is left unchanged.
            If lLayout IsNot Nothing Then
                'Update bom header to the newest target layout version (shows the newest version of columns)
                Dim LayoutVersion As Decimal = GetActiveLayoutVersion(lLayout.LY, -1)

                ' Searches Local, the entities the context already tracks, using every key of the
                ' record read above, including LY and SEQ, so the assignments below change the
                ' tracked instance the context will persist.
                Dim lTargetRndvSpIiLy = Session.Context.RndvSpIiLy.Local.Where(Function(x)
                                                                                    Return x.LY = lTargetInfo.LY AndAlso
                                                                                           x.SP = lTargetInfo.SP AndAlso
                                                                                           x.SP_VERSION = lTargetInfo.SP_VERSION AndAlso
                                                                                           x.IINODE = lTargetInfo.IINODE AndAlso
                                                                                           x.ICNODE = lTargetInfo.ICNODE AndAlso
                                                                                           x.SEQ = lTargetInfo.SEQ
                                                                                End Function).FirstOrDefault

                ' The target now points at the source's layout id, and its version is the layout's
                ' active version resolved with no preferred version (-1).
                lTargetRndvSpIiLy.LY = lLayout.LY
                lTargetRndvSpIiLy.LY_VERSION = LayoutVersion

            End If

        End Sub

        ''' <summary>
        ''' Delegates to VersionValidator for RndvLy layouts and returns only the resolved version
        ''' number; both callers in this file pass -1 as the preferred version.
        ''' </summary>
        Protected Function GetActiveLayoutVersion(ByVal aLy As Decimal, ByVal aPrefLyVersion As Decimal) As Decimal
            Return VersionValidator.TryGetActiveOrDefaultVersion(Of RndvLy)(aLy, aPrefLyVersion, True).Version
        End Function

        Private Sub AddBomHeaderLayoutEntity(aInfoField As SpecificationInfoItemRecord, aLayoutId As Decimal)
            Dim lLayoutVersion = GetActiveLayoutVersion(aLayoutId, -1)
            ' A new link always gets sequence 1 and the layout's active version, with its
            ' specification and node keys copied from the info field.
            Dim lRndvSpIiLy = New SpecificationInfoItemLayoutRecord With
            {
                .SP = aInfoField.SP,
                .SP_VERSION = aInfoField.SP_VERSION,
                .ICNODE = aInfoField.ICNODE,
                .IINODE = aInfoField.IINODE,
                .SEQ = 1,
                .LY = aLayoutId,
                .LY_VERSION = lLayoutVersion
            }
            ' Add only stages the entity on the context; nothing is written until the context is
            ' saved elsewhere.
            Session.Context.RndvSpIiLy.Add(lRndvSpIiLy)
        End Sub

#End Region
#Region "  Save/ update / delete block"

        ''' <summary>
        ''' Creates new Bom or update existing
        ''' </summary>
        ''' <param name="aNewBillOfMaterial">New bom equals header's primary key</param>
        ''' <param name="aOldBillOfMaterial">Old bom equals header's primary key and matched items' ids </param>
        ''' <remarks></remarks>
        Private Sub UpdateBillOfMaterialHeader(aNewBillOfMaterial As BillOfMaterialFullDTO,
                                               aOldBillOfMaterial As BillOfMaterialFullDTO,
                                               aComparisonResult As ComparisonResult)
            ' A missing location is the signal to delete: a header without one is treated as a
            ' request to remove the old header rather than update it.
            If aNewBillOfMaterial.Location.HasValue Then
                UpdateOrCreateBillOfMaterial(aNewBillOfMaterial, aOldBillOfMaterial, aComparisonResult)
            Else
                DeleteBillOfMaterialHeader(aOldBillOfMaterial)
            End If
        End Sub

        Private Sub DeleteBillOfMaterialHeader(aOldBillOfMaterial As BillOfMaterialFullDTO)
            ' Each key of the old DTO is read with .Value, so all seven must be set or the lookup
            ' throws before querying.
            Dim lDbBomHeader = Session.Context.RndvBomHeader.Where(Function(x) x.SP = aOldBillOfMaterial.SP.Value AndAlso
                                                                        x.SP_VERSION = aOldBillOfMaterial.SP_Version.Value AndAlso
                                                                        x.ALTERNATIVE = aOldBillOfMaterial.Alternative.Value AndAlso
                                                                        x.BOM_USAGE = aOldBillOfMaterial.BomUsage.Value AndAlso
                                                                        x.LO = aOldBillOfMaterial.Location.Value AndAlso
                                                                        x.ICNODE = aOldBillOfMaterial.InfoCardNodeNumber.Value AndAlso
                                                                        x.IINODE = aOldBillOfMaterial.InfoFieldNodeNumber.Value).FirstOrDefault
            ' A header that no longer exists is skipped without error.
            If lDbBomHeader IsNot Nothing Then
                DeleteRndvBomHeader(lDbBomHeader)
            End If
        End Sub

        ''' <summary>
        ''' Maps each attribute row of the item into a fresh AttributeDTO through CustomMapper, then
        ''' fills value lists for the whole set in one pass unless aFetchValueList is False.
        ''' </summary>
        Private Function GetAttributesOfBomItem(aRndvBomItem As RndvBomItem, Optional aFetchValueList As Boolean = True) As IEnumerable(Of AttributeDTO)
            Dim ret As New List(Of AttributeDTO)
            For Each bomItemAttribute In aRndvBomItem.RndvBomItemAu
                Dim attr = New AttributeDTO
                CustomMapper.Map(bomItemAttribute, attr)
                ret.Add(attr)
            Next
            If aFetchValueList Then
                BomItemAttributes.FillValueList(ret.AsQueryable)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Update/ Add Bom Items
        ''' </summary>
        ''' <param name="aNewBomItems">New bom equals header's primary key</param>
        ''' <remarks></remarks>
        Private Function UpdateBillOfMaterialItems(aNewBomItems As List(Of BillOfMaterialItemFullDTO),
                                                   aOldBomItems As List(Of BillOfMaterialItemFullDTO)) As Boolean
            Dim lCompareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer()
            ' The comparer is configured by CompareObjectsUtils; when it reports no differences,
            ' nothing is saved and False is returned.
            Dim ret = lCompareLogic.Compare(aNewBomItems, aOldBomItems)
            Dim lWasUpdated As Boolean

            If ret.Differences.Any Then
                lWasUpdated = SaveBillOfMaterialItems(aNewBomItems, aOldBomItems)
            Else
                lWasUpdated = False
            End If
            Return lWasUpdated
        End Function

        Private Function SaveBillOfMaterialItems(aNewBomItems As IEnumerable(Of BillOfMaterialItemFullDTO),
                                                 aOldBomItems As ICollection(Of BillOfMaterialItemFullDTO)) As Boolean

            Dim lWasUpdated As Boolean = False
            ' Item numbers are validated across the whole new set before any item is touched.
            ValidateBomItemNumbers(aNewBomItems)
            For Each lNewBomItem In aNewBomItems
                If lNewBomItem.IsNewEntity Then

                Else
                    ValidateBomItemProperties(lNewBomItem)
                    ' Old and new items are paired by ItemNumber, taking the first old item with
                    ' that number.
                    Dim lOldBomItem = aOldBomItems.FirstOrDefault(Function(x)
                                                                      Return x.ItemNumber = lNewBomItem.ItemNumber
                                                                  End Function)
                    If lOldBomItem IsNot Nothing Then
                        ' This removes the pairing from the caller's own list. For example, with
                        ' old items 10, 20, 30 and new items 10, 30, only 20 is left to be passed
                        ' to RemoveBomItems below.
                        aOldBomItems.Remove(lOldBomItem)
                    End If

                    ' lOldBomItem is Nothing when no old item had this number.
                    Dim lIsItemUpdated = AddOrUpdateBomItem(lNewBomItem, lOldBomItem)
                    ' Sticky OR: once any item reports a change the result stays True, yet
                    ' AddOrUpdateBomItem still runs for every remaining item because it is called
                    ' before the flag is read.
                    lWasUpdated = If(lWasUpdated = True, True, lIsItemUpdated)
                End If
            Next
            ' RemoveBomItems runs even when earlier items already reported changes, and its result
            ' is folded into the same flag.
            Dim lWasItemsRemoved = RemoveBomItems(aOldBomItems)
            lWasUpdated = If(lWasUpdated = True, True, lWasItemsRemoved)
            Return lWasUpdated
        End Function

#End Region
    End Class
End Namespace
