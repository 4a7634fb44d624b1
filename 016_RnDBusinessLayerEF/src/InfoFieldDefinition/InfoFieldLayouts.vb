' Keeps the rows in Session.Context.RndvIeLy that link one info field version to layouts. The read
' methods filter those rows by info field id and version and return DTOs or a layout id. The
' update methods add, edit or remove rows and set each row's WHAT to Add, Edit or Delete. Changes
' are only staged in the context, and nothing here saves them.
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.InfoFieldDefinition
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Enums

Namespace InfoFieldDefinition
Public Class InfoFieldLayouts
    Inherits BusinessObject
    Implements IInfoFieldLayouts

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetBomItemLayoutAssociations(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As System.Collections.Generic.List(Of InfoFieldLayoutDTO) Implements IInfoFieldLayouts.GetBomItemLayoutAssociations
        ' The layout type is read through the RndvLy navigation. Sorting by ShortDescription
        ' happens after CustomMapper projects each row to a DTO.
        Return (From x In Session.Context.RndvIeLy Where x.IE = aInfoFieldId AndAlso x.VERSION = aInfoFieldVersion AndAlso x.RndvLy.LY_TP = LayoutType.BomItemList).Select(CustomMapper.RndvIeLy_Dto).OrderBy(Function(x) x.ShortDescription).ToList
    End Function

    Public Function GetBomHeaderLayoutAssociations(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As System.Collections.Generic.List(Of InfoFieldLayoutDTO) Implements IInfoFieldLayouts.GetBomHeaderLayoutAssociations
        Return (From x In Session.Context.RndvIeLy Where x.IE = aInfoFieldId AndAlso x.VERSION = aInfoFieldVersion AndAlso x.RndvLy.LY_TP = LayoutType.BomHeader).Select(CustomMapper.RndvIeLy_Dto).OrderBy(Function(x) x.ShortDescription).ToList
    End Function

    ''' <summary>
    ''' The old list is changed in place. Each new association whose Layout matches an old one
    ''' removes that old entry, so only the associations to delete are left in the old list after
    ''' the first loop.
    ''' </summary>
    Public Sub UpdateLayoutAssociations(aOldLayoutAssociations As List(Of InfoFieldLayoutDTO), aNewLayoutAssociations As List(Of InfoFieldLayoutDTO)) Implements IInfoFieldLayouts.UpdateLayoutAssociations
        Dim lItem As Global.RnD.Model.EF.RndvIeLy
        For Each vNewLayoutAssociation In aNewLayoutAssociations
            ' The match is on Layout only. Two entries with the same layout but different layout
            ' versions count as the same association.
            Dim lOldLayoutAssociation = aOldLayoutAssociations.FirstOrDefault(Function(x) x.Layout = vNewLayoutAssociation.Layout)
            If lOldLayoutAssociation IsNot Nothing Then
                aOldLayoutAssociations.Remove(lOldLayoutAssociation)
            End If
            ' The existing row is found without the layout version, so it can differ from the one
            ' in the DTO.
            lItem = Session.Context.RndvIeLy.Where(Function(x) x.IE = vNewLayoutAssociation.InfoField AndAlso x.VERSION = vNewLayoutAssociation.InfoFieldVersion AndAlso x.LY = vNewLayoutAssociation.Layout).FirstOrDefault
            If lItem Is Nothing Then
                Session.Context.RndvIeLy.AddFast(Session.Context, New Global.RnD.Model.EF.RndvIeLy With {.IE = vNewLayoutAssociation.InfoField, .VERSION = vNewLayoutAssociation.InfoFieldVersion, .LY = vNewLayoutAssociation.Layout, .LY_VERSION = vNewLayoutAssociation.LayoutVersion, .IS_DEFAULT = If(vNewLayoutAssociation.IsDefault, "1", "0"), .LY_SHORT_DESC = vNewLayoutAssociation.ShortDescription, .WHAT = What.Add.ToString})
            Else
                ' ShortDescription and WHAT are updated only when a row goes from non-default to
                ' default. For example, a row with "0" and a new IsDefault of True gets WHAT Edit
                ' and "1". A row with "1" and False only gets "0".
                If lItem.IS_DEFAULT = "0" AndAlso vNewLayoutAssociation.IsDefault Then
                    lItem.WHAT = What.Edit.ToString
                    lItem.LY_SHORT_DESC = vNewLayoutAssociation.ShortDescription
                End If
                lItem.IS_DEFAULT = If(vNewLayoutAssociation.IsDefault, "1", "0")
            End If
        Next
        For Each vOldLayoutAssociation In aOldLayoutAssociations
            ' Unlike the lookup above, FindFast uses all four key parts, including the layout
            ' version.
            Dim lItemToRemove = Session.Context.RndvIeLy.FindFast(Session.Context, vOldLayoutAssociation.InfoField, vOldLayoutAssociation.InfoFieldVersion, vOldLayoutAssociation.Layout, vOldLayoutAssociation.LayoutVersion)
            If lItemToRemove IsNot Nothing Then
                ' The description and the Delete marker are set on the entity before it is removed
                ' from the set.
                lItemToRemove.LY_SHORT_DESC = vOldLayoutAssociation.ShortDescription
                lItemToRemove.WHAT = What.Delete.ToString
                Session.Context.RndvIeLy.RemoveFast(Session.Context, lItemToRemove)
            End If
        Next
    End Sub

    Public Sub UpdateInfoFieldLayout(aNewLayoutId As Decimal?, aIsDefault As Boolean, aNewInfoField As InfoFieldFullDTO) Implements IInfoFieldLayouts.UpdateInfoFieldLayout
        If aNewLayoutId IsNot Nothing AndAlso aNewInfoField IsNot Nothing AndAlso aNewInfoField.ID IsNot Nothing Then
            ' The result is dereferenced below without a null check.
            Dim lLayout = Layout.GetActiveLayout(aNewLayoutId.Value)
            ' This takes the first row for the info field version, whatever its layout.
            Dim ly_ie = Session.Context.RndvIeLy.Where(Function(x) x.IE = aNewInfoField.ID AndAlso x.VERSION = aNewInfoField.ObjectVersion).FirstOrDefault
            If ly_ie IsNot Nothing Then
                ' If the row already points at the same layout id and version, nothing is changed.
                If ly_ie.LY = lLayout.ID AndAlso ly_ie.LY_VERSION = lLayout.ObjectVersion Then
                    Exit Sub
                End If
                ' Otherwise the old row is removed with a plain Remove, without a WHAT marker, and
                ' a new row is added below.
                Session.Context.RndvIeLy.Remove(ly_ie)
            End If
            Session.Context.RndvIeLy.AddFast(Session.Context, New Global.RnD.Model.EF.RndvIeLy With {.IE = aNewInfoField.ID.Value, .VERSION = aNewInfoField.ObjectVersion.Value, .LY = lLayout.ID.Value, .LY_VERSION = lLayout.ObjectVersion.Value, .IS_DEFAULT = If(aIsDefault, "1", "0"), .LY_SHORT_DESC = lLayout.ShortDescription, .WHAT = What.Add.ToString})
        End If
    End Sub

    Public Function GetLayoutId(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal) As Decimal? Implements IInfoFieldLayouts.GetLayoutId
        Dim vRndvIeLy = Session.Context.RndvIeLy.Where(Function(x) x.IE = aInfoFieldId AndAlso x.VERSION = aInfoFieldVersion).FirstOrDefault
        ' Returns Nothing when the info field version has no layout row.
        Return vRndvIeLy?.LY
    End Function

End Class
End Namespace
