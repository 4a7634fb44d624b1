' Keeps BOM header defaults and audit text, deletes headers together with their items, and
' validates incoming BOM item DTOs. Header and item audits share one path: the WHAT code is stored
' on the entity, then GetAuditParameters looks up descriptive values that SetAuditWhatDescription
' uses. Deletion writes deletion audit text onto each item and the header before removing them
' from the session context; no save is made here. The validators throw a BusinessException with
' translated text at the first problem they find.
Imports DeepCloner
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Mapping
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Common
Imports RnD.Common.AppSettings
Imports RnD.Common.Constants.Hana.UserLanguages
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity

Namespace Specification
Partial Public Class BillOfMaterial
    Inherits BusinessObject
    Implements IBillOfMaterial

#Region "Logic Part"

#Region "[Update method]"

    Private Sub SetDefaultValues(ByVal aEntity As RndvBomHeader)
        Dim lSpIm = FindFast(Session.Context.RndvSpIi, Session.Context, aEntity.SP, aEntity.SP_VERSION, aEntity.IC, aEntity.ICNODE, aEntity.IINODE)
        ' LOG_HS is copied from the matching SP/II row found via SP, version, IC and both nodes;
        ' with no match it is set to NullableBool.Null rather than left as it was.
        aEntity.LOG_HS = If(lSpIm IsNot Nothing, lSpIm.LOG_HS, NullableBool.Null)
    End Sub

    Public Sub SetAuditMessage(ByVal aEntity As RndvBomHeader, ByVal aAuditMessage As String) Implements IBillOfMaterial.SetAuditMessage
        aEntity.WHAT = aAuditMessage
        ' Audit parameters are looked up from the entity's own keys, so the description reflects
        ' the header's current location, usage and SP/II title.
        Dim lAuditParameters = GetAuditParameters(aEntity.SP, aEntity.SP_VERSION, aEntity.ICNODE, aEntity.IINODE, aEntity.LO, aEntity.BOM_USAGE)
        aEntity.SetAuditWhatDescription(aEntity.WHAT, Session, Nothing, lAuditParameters)
    End Sub

    Public Sub SetItemAuditMessage(ByVal aEntity As RndvBomItem, ByVal aAuditMessage As String) Implements IBillOfMaterial.SetItemAuditMessage
        aEntity.WHAT = aAuditMessage
        Dim lAuditParameters = GetAuditParameters(aEntity.SP, aEntity.SP_VERSION, aEntity.ICNODE, aEntity.IINODE, aEntity.LO, aEntity.BOM_USAGE)
        aEntity.SetAuditWhatDescription(aEntity.WHAT, Session, Nothing, lAuditParameters)
    End Sub

    Public Function GetAuditParameters(ByVal aSp As Decimal, ByVal aSpVersion As Decimal, ByVal aIcNode As Decimal, ByVal aIiNode As Decimal, ByVal aLocationId As Decimal, ByVal aBomUsage As Decimal) As Dictionary(Of String, Object) Implements IBillOfMaterial.GetAuditParameters
        Dim lLocation = FindFast(Session.Context.RndvLo, Session.Context, aLocationId)
        Dim lUsage = FindFast(Session.Context.RndvBomUsage, Session.Context, aBomUsage)
        ' IC is not part of this filter, so when several rows share these four keys, whichever one
        ' the query returns first provides the title.
        Dim lSpIi = Session.Context.RndvSpIi _
          .FirstOrDefault(Function(x) x.SP = aSp _
           AndAlso x.SP_VERSION = aSpVersion _
           AndAlso x.ICNODE = aIcNode _
           AndAlso x.IINODE = aIiNode)


        ' All three keys are always added; a lookup with no match contributes an empty string
        ' instead of leaving a key out.
        Dim lResult As New Dictionary(Of String, Object)
        lResult.Add("LO_SHORT_DESC", If(lLocation IsNot Nothing, lLocation.SHORT_DESC, String.Empty))
        lResult.Add("USAGE", If(lUsage IsNot Nothing, lUsage.SHORT_DESC, String.Empty))
        lResult.Add("DISP_TITLE", If(lSpIi IsNot Nothing, lSpIi.DSP_TITLE, String.Empty))
        Return lResult
    End Function

    ''' <summary>
    ''' Removes the access and language rows and every item that shares the header's SP, SP_VERSION,
    ''' ICNODE, IINODE, LO, ALTERNATIVE and BOM_USAGE, then the header itself.
    ''' </summary>
    Private Sub DeleteRndvBomHeader(ByVal aOldEntity As RndvBomHeader)
        ' Access and language child rows are cleared first, so the header is no longer linked to
        ' them when it is removed.
        aOldEntity.RndvBomHeaderAc.Clear()
        aOldEntity.RndvBomHeaderLang.Clear()

        ' Items are matched on the header's whole key, so only this header's items are deleted.
        Dim lItems = Session.Context.RndvBomItem.Where(Function(x) x.SP = aOldEntity.SP AndAlso x.SP_VERSION = aOldEntity.SP_VERSION AndAlso x.ICNODE = aOldEntity.ICNODE AndAlso x.IINODE = aOldEntity.IINODE AndAlso x.LO = aOldEntity.LO AndAlso x.ALTERNATIVE = aOldEntity.ALTERNATIVE AndAlso x.BOM_USAGE = aOldEntity.BOM_USAGE).ToList

        For Each lItem In lItems
            ' Every item receives its deletion audit text before RemoveRange, and the header
            ' receives its own afterwards.
            SetItemAuditMessage(lItem, What.bomItemHasBeenDeleted.GetDescription)
        Next

        Session.Context.RndvBomItem.RemoveRange(lItems)
        SetAuditMessage(aOldEntity, What.bomHasBeenDeleted.GetDescription)
        Session.Context.RndvBomHeader.Remove(aOldEntity)
    End Sub

    Private Sub ValidateBomItemNumbers(ByVal aBomItems As IEnumerable(Of BillOfMaterialItemFullDTO))
        Dim lItemNumbers As New HashSet(Of Decimal)

        ' Example: item numbers 10, 20, 10 throw on the third item, while an empty sequence passes
        ' without error.
        For Each lItem In aBomItems
            If lItemNumbers.Contains(lItem.ItemNumber) Then
                Throw New BusinessException(GetTranslatedException("ItemNumber duplicate"))
            End If

            lItemNumbers.Add(lItem.ItemNumber)
        Next
    End Sub

    Private Sub ValidateBomItemProperties(ByVal aBomItem As BillOfMaterialItemFullDTO)
        'Check Unit
        If String.IsNullOrWhiteSpace(aBomItem.Unit) Then
            Throw New BusinessException(GetTranslatedException("BOMItemUnitNotSet"))
        End If

        Dim lMaterial = GetMaterialOfSpecification(aBomItem.ComponentSp)

        ' Whether the unit is allowed depends on the component specification's material and source
        ' together with the item's location.
        Dim lIsUnitValid = IsUnitAllowedForMaterial(lMaterial.MA, lMaterial.MA_SOURCE, aBomItem.Location, aBomItem.Unit)

        If Not lIsUnitValid Then
            Throw New BusinessException(String.Format(GetTranslatedException("BOMItemUnitIsInvalid")))
        End If
    End Sub

#End Region
#End Region

End Class
End Namespace
