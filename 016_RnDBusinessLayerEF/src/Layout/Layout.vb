' Reads and prepares layout data: GetFull assembles one layout with its detail rows, BOM header
' details, phantom details, translations and preferences, and CreateLayout builds an unsaved
' layout header from the layout object definition's defaults. Both query the context of the
' session passed to BusinessObject.
Imports System.Linq.Expressions

Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.CommonTypes
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Layout
  Partial Public Class Layout
    Inherits BusinessObject
    Implements ILayout

    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    Public Function GetFull(aLayoutId As Decimal, aLayoutVersion As Decimal) As LayoutFullDTO Implements ILayout.GetFull
      Dim lLayout As LayoutFullDTO

      ' A version of -1 selects the active version. SingleOrDefault gives Nothing when no row
      ' matches and throws when more than one does.
      If aLayoutVersion = -1 Then
        lLayout = (From lLy In Session.Context.RndvLy Where lLy.LY = aLayoutId AndAlso lLy.ACTIVE = NullableBool.True).Select(CustomMapper.RndvLy_FullDto).SingleOrDefault
      Else
        lLayout = (From lLy In Session.Context.RndvLy Where lLy.LY = aLayoutId AndAlso lLy.VERSION = aLayoutVersion).Select(CustomMapper.RndvLy_FullDto).SingleOrDefault
      End If

      If lLayout IsNot Nothing Then
        ' Details are keyed by the loaded header's ID and ObjectVersion, so with -1 they follow
        ' whichever version is active.
        lLayout.LayoutDetails = (From lLy In Session.Context.RndvLyDetails Where lLy.LY = lLayout.ID AndAlso lLy.VERSION = lLayout.ObjectVersion).Select(CustomMapper.RndvLyDetails_Dto).ToList
        lLayout.BomHeaderLayoutDetails = (From lLy In Session.Context.RndvLyBomHeaderDetails Where lLy.LY = lLayout.ID AndAlso lLy.VERSION = lLayout.ObjectVersion).Select(CustomMapper.RndvLyBomHeaderDetails_Dto).ToList
        GetAdditionalData(lLayout.LayoutDetails.AsEnumerable)
        GetAdditionalData(lLayout.BomHeaderLayoutDetails.AsEnumerable)
        InsertPhantomLayoutDetails(lLayout)
        lLayout.Translations = MultiLanguage.GetTranslations(lLayout)
        lLayout.LocalizableProperties = MultiLanguage.GetProperties(lLayout)
        ' Uses the resolved version, so ObjectVersion must have a value here.
        lLayout.Preferences = LayoutPreferences.GetPreferencesForLayout(aLayoutId, lLayout.ObjectVersion.Value).ToList

      End If

      ' Nothing when no header matched.
      Return lLayout
    End Function

    Public Function CreateLayout() As LayoutHeaderDTO Implements ILayout.CreateLayout
      Dim lLayout = New LayoutHeaderDTO
      Dim lRndvLy = New RndvLy
      ' ToList loads every object definition before filtering, so the ObjectType comparison runs
      ' in memory.
      Dim lObjectDef = (From lDef In Session.Context.RndvObjects Select lDef).ToList.Where(Function(item) item.OBJECT = ObjectType.LAYOUT).FirstOrDefault
      ' The first transition out of status 1000002D in the default lifecycle gives the starting
      ' status. This and the next queries need matching rows, because their fields are read with
      ' no Nothing check.
      Dim lTransition = (From lSs In Session.Context.RndvLcTr Where lSs.LC = lObjectDef.DEF_LC AndAlso lSs.SS_FROM = 1000002D Select lSs).FirstOrDefault
      Dim lStatus = (From lFlags In Session.Context.RndvSs Where lFlags.SS = lTransition.SS_TO Select lFlags).FirstOrDefault
      Dim lCycle = (From lLifeCycle In Session.Context.RndvLc Where lLifeCycle.LC = lObjectDef.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True Select lLifeCycle).FirstOrDefault

      ' LY 0 and VERSION 1 mark a new layout. It is only mapped into the DTO and is not added to
      ' the context.
      lRndvLy.LY = 0
      lRndvLy.LY_TP = LayoutType.Undefined
      lRndvLy.VERSION = 1
      lRndvLy.ACTIVE = lStatus.ACTIVE
      lRndvLy.ALLOW_MODIFY = lStatus.ALLOW_MODIFY
      lRndvLy.LC = lObjectDef.DEF_LC
      lRndvLy.LC_VERSION = lCycle.VERSION
      lRndvLy.LOG_HS = lObjectDef.LOG_HS
      lRndvLy.SS = lTransition.SS_TO

      Common.CustomMapper.Map(lRndvLy, lLayout)

      lLayout.LifeCycleDescription = lCycle.NAME

      Return lLayout
    End Function

  End Class
End Namespace
