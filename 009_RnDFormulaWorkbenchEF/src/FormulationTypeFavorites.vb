' Keeps the favorites and the three assigned layouts of a formulation type in step with
' caller-edited lists, keyed by request template id and version. Favorites are read as mapped
' DTOs. Updates diff a new list against an old one with a shared object comparer, then add, re-map
' or delete entity rows on Session.Context, matching DTO ID to UNIQUE_ID. Copying reuses that path
' with no old list. Layouts are read into fixed node, component and grid slots, and each changed
' slot is written as a removal, an addition or both, each carrying an audit description built from
' the layout and its type.
Imports System.Globalization
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Oracle.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities

Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.FormulationType
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Common

Public Class FormulationTypeFavorites
  Inherits BusinessObject
  Implements IFormulationTypeFavorites

  Public Sub New(ByVal aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

#Region "IFormulationTypeFavorites Implementation"
  ''' <summary>
  ''' Returns an empty list when the template version has no favorites; otherwise each DTO's
  ''' LogHistory is stamped from the 'fmfav' object setting.
  ''' </summary>
  Public Function GetFavorites(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?) As IEnumerable(Of FormulationFavoriteDTO) Implements IFormulationTypeFavorites.GetFavorites
    Dim lFavList = Me.Session.Context.RndvFtFavorite.Where(Function(x) x.RT = aRequestTemplate.Value AndAlso x.RT_VERSION = aRequestTemplateVersion.Value).Select(CustomMapper.RndvFtFavorite_FullDtoCompiled).ToList
    If lFavList IsNot Nothing AndAlso lFavList.Any Then
      Dim objects = Session.Context.RndvObjects.FindFast(Session.Context, "fmfav")
      ' Defaults to Yes when no 'fmfav' object row is found.
      Dim loghist = NullableBool.Yes
      If objects IsNot Nothing Then
        loghist = objects.LOG_HS
      End If
      For Each fav In lFavList
        fav.LogHistory = loghist
      Next
    End If
    Return lFavList
  End Function

  ''' <summary>
  ''' Feeds the source favorites to UpdateFavorites as the new list with no old list, so each item
  ''' differs from Nothing and is written under the destination keys. Destination favorites already
  ''' stored are never deleted, because no old items are left over to remove.
  ''' </summary>
  Public Function CopyFavorites(ByVal aSourceRequestTemplate As Decimal, ByVal aSourceRequestTemplateVersion As Decimal, ByVal aDestinationRequestTemplate As Decimal, ByVal aDestinationRequestTemplateVersion As Decimal) As IEnumerable(Of FormulationFavoriteDTO) Implements IFormulationTypeFavorites.CopyFavorites
    Dim lOldFavoritesEnumerable As IEnumerable(Of FormulationFavoriteDTO) = Me.GetFavorites(aSourceRequestTemplate, aSourceRequestTemplateVersion)
    Dim lOldFavoritesList = If(lOldFavoritesEnumerable Is Nothing, Nothing, lOldFavoritesEnumerable.ToList)
    Dim lNewFavoritesList = lOldFavoritesList
    Me.UpdateFavorites(aDestinationRequestTemplate, aDestinationRequestTemplateVersion, lNewFavoritesList, Nothing)
    Return lNewFavoritesList
  End Function

  Public Sub UpdateFavorites(ByVal aRequestTemplateId As Decimal?, ByVal aRequestTemplateVersion As Decimal?, ByVal aNewFavorites As IEnumerable(Of FormulationFavoriteDTO), ByVal aOldFavorites As IEnumerable(Of FormulationFavoriteDTO)) Implements IFormulationTypeFavorites.UpdateFavorites

    Dim lNewFormulationFavorites = If(aNewFavorites Is Nothing, Nothing, aNewFavorites.ToList)
    Dim lOldFormulationFavorites = If(aOldFavorites Is Nothing, Nothing, aOldFavorites.ToList)

    ' Compares whole lists first, so two equal lists do no database work.
    Dim lNewFavoritesCompResult = CompareObjectsUtils.GetObjectComparer().Compare(lNewFormulationFavorites, lOldFormulationFavorites)

    ' Without both template keys nothing is saved, even when the lists differ.
    If aRequestTemplateId.HasValue AndAlso aRequestTemplateVersion.HasValue AndAlso lNewFavoritesCompResult.Differences.Any Then
      Me.Save(lNewFormulationFavorites, lOldFormulationFavorites, aRequestTemplateId.Value, aRequestTemplateVersion.Value)
    End If

  End Sub
#End Region

  ''' <summary>
  ''' Diffs item by item. Example: old {1,2}, new {2 edited, 3} re-maps row 2, adds 3 and removes
  ''' row 1.
  ''' </summary>
  Private Sub Save(ByVal aNewFormulationFavorites As List(Of FormulationFavoriteDTO), ByVal aOldFormulationFavorites As List(Of FormulationFavoriteDTO), ByVal aRequestTemplateId As Decimal, ByVal aRequestTemplateVersion As Decimal)

    Dim comparer = CompareObjectsUtils.GetObjectComparer()
    Dim lDbSet = Me.Session.Context.RndvFtFavorite
    Dim dbObjects = lDbSet.Where(Function(lFav) lFav.RT = aRequestTemplateId AndAlso lFav.RT_VERSION = aRequestTemplateVersion).ToList()

    ' Nothing is treated as empty, so a null new list deletes every stored row matched by an old
    ' item.
    aNewFormulationFavorites = If(aNewFormulationFavorites Is Nothing, New List(Of FormulationFavoriteDTO), aNewFormulationFavorites)
    aOldFormulationFavorites = If(aOldFormulationFavorites Is Nothing, New List(Of FormulationFavoriteDTO), aOldFormulationFavorites)

    For Each lNewFormulationFav In aNewFormulationFavorites
      Dim lOldFormulationFav As FormulationFavoriteDTO = aOldFormulationFavorites.Where(Function(lFavorite As FormulationFavoriteDTO) lFavorite.ID = lNewFormulationFav.ID).FirstOrDefault()
      Dim lFavFromDb = dbObjects.FirstOrDefault(Function(aFav As RndvFtFavorite) aFav.UNIQUE_ID = Convert.ToDecimal(lNewFormulationFav.ID, CultureInfo.InvariantCulture))
      If lOldFormulationFav IsNot Nothing Then
        ' Removing each matched old item leaves only favorites absent from the new list; this
        ' mutates the copy made in UpdateFavorites, not the caller's sequence.
        aOldFormulationFavorites.Remove(lOldFormulationFav)
      End If
      ' A new item with no old match is compared with Nothing, which counts as a difference: it is
      ' added, or updated when a stored row already has that UNIQUE_ID.
      Dim lCompResult = comparer.Compare(lNewFormulationFav, lOldFormulationFav)
      If lCompResult.Differences.Any() Then
        AddOrUpdate(lNewFormulationFav, lOldFormulationFav, lFavFromDb, aRequestTemplateId, aRequestTemplateVersion)
      End If
    Next

    For Each lNotExistintFav In aOldFormulationFavorites
      Dim lFavFromDb = dbObjects.FirstOrDefault(Function(aFav As RndvFtFavorite) aFav.UNIQUE_ID = Convert.ToDecimal(lNotExistintFav.ID, CultureInfo.InvariantCulture))
      If lFavFromDb IsNot Nothing Then
        Me.Session.Context.RndvFtFavorite.Remove(lFavFromDb)
      End If
    Next
  End Sub

  Private Sub AddOrUpdate(ByVal aNewFavoriteItem As FormulationFavoriteDTO, ByVal aOldFavoriteItem As FormulationFavoriteDTO, ByVal aItemFromDb As RndvFtFavorite, ByVal aRequestTemplateId As Decimal, ByVal aRequestTemplateVersion As Decimal)
    If aItemFromDb Is Nothing Then
      Me.AddFormulationFavoriteItem(aNewFavoriteItem, aRequestTemplateId, aRequestTemplateVersion)
    Else
      Me.UpdateFormulationFavoriteItem(aNewFavoriteItem, aOldFavoriteItem, aItemFromDb)
    End If
  End Sub

  Private Sub AddFormulationFavoriteItem(ByVal aNewFormulationFavorite As FormulationFavoriteDTO, ByVal aRequestTemplateId As Decimal, ByVal aRequestTemplateVersion As Decimal)

    Dim lNewFormulationTypeFavoriteItem As New RndvFtFavorite
    lNewFormulationTypeFavoriteItem = CustomMapper.Map(aNewFormulationFavorite, lNewFormulationTypeFavoriteItem)
    ' Template keys are set after mapping, so the row belongs to the target version whatever the
    ' DTO carried; this is what places copied items under the destination.
    lNewFormulationTypeFavoriteItem.RT = aRequestTemplateId
    lNewFormulationTypeFavoriteItem.RT_VERSION = aRequestTemplateVersion
    Me.Session.Context.RndvFtFavorite.AddFast(Me.Session.Context, lNewFormulationTypeFavoriteItem)

  End Sub

  Private Sub UpdateFormulationFavoriteItem(ByVal aNewFavoriteItem As FormulationFavoriteDTO, ByVal aOldFavoriteItem As FormulationFavoriteDTO, ByVal aItemFromDb As RndvFtFavorite)
    ' Repeats Save's comparison; with a null old item it always differs, so the stored row is
    ' overwritten from the DTO.
    Dim lCompResultFavorites = CompareObjectsUtils.GetObjectComparer().Compare(aNewFavoriteItem, aOldFavoriteItem)
    If lCompResultFavorites.Differences.Any Then
      CustomMapper.Map(aNewFavoriteItem, aItemFromDb)
    End If
  End Sub


End Class

Public Class FormulationTypeAssignedLayouts
  Inherits BusinessObject
  Implements IFormulationTypeAssignedLayouts

  Public Sub New(ByVal aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  Public Function GetAssignedLayouts(ByVal aRequestTemplate As Decimal, ByVal aRequestTemplateVersion As Decimal) As AssignedFormulationTypeLayouts Implements IFormulationTypeAssignedLayouts.GetAssignedLayouts
    ' Goes through the request template entity's RndvFtLy navigation and projects each link to a
    ' DTO.
    Dim lLayoutsQuery = Me.Session.Context.RndvRt.FindFast(Me.Session.Context, aRequestTemplate, aRequestTemplateVersion).RndvFtLy.Select(CustomMapper.RndvFtLy_FullDtoCompiled)

    ' Each slot starts as a placeholder with only LayoutType given, so callers get three non-null
    ' slots even when nothing is assigned.
    Dim lAssignedLayouts As New AssignedFormulationTypeLayouts With {
      .NodeFormulationLayout = New AssignedFormulationTypeLayoutDTO With {.LayoutType = LayoutType.FormulationNode},
      .ComponentFormulationLayout = New AssignedFormulationTypeLayoutDTO With {.LayoutType = LayoutType.ComponentListComponents},
      .GridFormultaionLayout = New AssignedFormulationTypeLayoutDTO With {.LayoutType = LayoutType.PARTICIPANTS}
     }
    If lLayoutsQuery IsNot Nothing Then
      ' A later link of the same type replaces an earlier one; links of any other type are
      ' ignored.
      For Each l In lLayoutsQuery
        Select Case l.LayoutType
          Case LayoutType.PARTICIPANTS
            lAssignedLayouts.GridFormultaionLayout = l
          Case LayoutType.ComponentListComponents
            lAssignedLayouts.ComponentFormulationLayout = l
          Case LayoutType.FormulationNode
            lAssignedLayouts.NodeFormulationLayout = l
        End Select
      Next
    End If
    Return lAssignedLayouts
  End Function

  ''' <summary>
  ''' Saves each slot independently in the order node, grid, component, diffing each against the old
  ''' snapshot.
  ''' </summary>
  Friend Sub Update(ByVal aNewList As AssignedFormulationTypeLayouts, ByVal aOldList As AssignedFormulationTypeLayouts, ByVal aRtId As Decimal?, ByVal aRtVersion As Decimal?) Implements IFormulationTypeAssignedLayouts.Update
    Me.SaveFormulationLayout(aNewList.NodeFormulationLayout, aOldList.NodeFormulationLayout, aRtId, aRtVersion)
    Me.SaveFormulationLayout(aNewList.GridFormultaionLayout, aOldList.GridFormultaionLayout, aRtId, aRtVersion)
    Me.SaveFormulationLayout(aNewList.ComponentFormulationLayout, aOldList.ComponentFormulationLayout, aRtId, aRtVersion)
  End Sub

  ''' <summary>
  ''' LY 0 means no layout. Example: old 5 and new 7 replace the stored link, old 5 and new 0 delete
  ''' it, and old 0 and new 7 add it. If the old link is not found, nothing happens.
  ''' </summary>
  Private Sub SaveFormulationLayout(ByVal aNewLayout As AssignedFormulationTypeLayoutDTO, ByVal aOldLayout As AssignedFormulationTypeLayoutDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
    Dim comparer = CompareObjectsUtils.GetObjectComparer(GetType(AssignedFormulationTypeLayoutDTO))
    Dim lNewLayoutsCompResult = comparer.Compare(aNewLayout, aOldLayout)
    If lNewLayoutsCompResult.Differences.Any Then
      If aOldLayout IsNot Nothing AndAlso aOldLayout.LY <> 0 Then
        Dim itemFromDb = Me.Session.Context.RndvFtLy.FindFast(Me.Session.Context, aParentId, aParentVersion, aOldLayout.LY, aOldLayout.LY_Version)
        If Not itemFromDb Is Nothing Then
          If aNewLayout.LY <> 0 Then
            Me.UpdateLayout(itemFromDb, aNewLayout, aParentId, aParentVersion)
          Else
            Me.RemoveLayout(itemFromDb)
          End If
        End If
      Else
        ' Also reached when old and new both have LY 0 but differ in other fields;
        ' AddAssignedLayout then returns without adding.
        Me.AddAssignedLayout(aNewLayout, aParentId, aParentVersion)
      End If
    End If
  End Sub

  Private Sub RemoveLayout(ByVal aOldLayout As RndvFtLy)
    ' WHAT and the audit description are set before RemoveFast, so the removed entity carries its
    ' removal marker and details.
    aOldLayout.WHAT = What.FMT_LAYOUT_REMOVED.ToString
    aOldLayout.SetAuditWhatDescription(aOldLayout.WHAT, Me.Session, Nothing, GetAuditDetails(aOldLayout))
    Me.Session.Context.RndvFtLy.RemoveFast(Me.Session.Context, aOldLayout)
  End Sub

  ''' <summary>
  ''' Leaves two audit entries, one removal and one addition, rather than a single edit.
  ''' </summary>
  Private Sub UpdateLayout(ByVal aItemFromDb As RndvFtLy, ByVal aNewLayout As AssignedFormulationTypeLayoutDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
    'we just remove old layout and add new layout because object structure is not visible for history
    Me.RemoveLayout(aItemFromDb)
    Me.AddAssignedLayout(aNewLayout, aParentId, aParentVersion)
  End Sub

  Private Sub AddAssignedLayout(ByVal aNewAssignedLayout As AssignedFormulationTypeLayoutDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
    If aNewAssignedLayout Is Nothing OrElse aNewAssignedLayout.LY = 0 Then Exit Sub
    Dim lNewLayout As New RndvFtLy With {
      .RT = CDec(aParentId),
      .RT_VERSION = CDec(aParentVersion),
      .LY = aNewAssignedLayout.LY,
      .LY_VERSION = aNewAssignedLayout.LY_Version,
      .LY_TP = aNewAssignedLayout.LayoutType
    }
    lNewLayout.WHAT = What.FMT_LAYOUT_ADDED.ToString
    lNewLayout.SetAuditWhatDescription(lNewLayout.WHAT, Me.Session, Nothing, GetAuditDetails(lNewLayout))
    Me.Session.Context.RndvFtLy.AddFast(Me.Session.Context, lNewLayout)
  End Sub

  ''' <summary>
  ''' Builds audit details from the stored layout found by the link's LY and LY_VERSION.
  ''' </summary>
  Private Function GetAuditDetails(ByVal aLayout As RndvFtLy) As Dictionary(Of String, Object)
    Dim lLayout = Me.Session.Context.RndvLy.FindFast(Me.Session.Context, aLayout.LY, aLayout.LY_VERSION)
    ' The DescriptionAttribute on the layout's LY_TP enum member supplies the key for the layout
    ' type lookup.
    Dim attrib = lLayout.LY_TP.GetType().GetMember(lLayout.LY_TP.ToString()).SingleOrDefault().GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False).Cast(Of System.ComponentModel.DescriptionAttribute)().FirstOrDefault
    Dim lLayoutType = Me.Session.Context.RndvLyTypes.FindFast(Me.Session.Context, attrib.Description)
    Dim auditDic = New Dictionary(Of String, Object) From {
      {"LY_SHORT_DESC", lLayout.SHORT_DESC},
      {"LY_TYPE_SHORT_DESC", lLayoutType.DESCRIPTION}
    }
    Return auditDic
  End Function

End Class
