' Creates new layout versions and resolves layouts from user or task preferences. CreateNewVersion
' loads the full source layout and gives it the next free version number. It then inserts it with
' its grid details, BOM header details and preferences, and copies translations from the source
' version. The preference lookups call database functions whose PREF_VALUE is parsed as a layout
' id. That id then goes through GetActiveLayout, which throws rather than returning Nothing when
' no active row exists. GetBomHeaderLayoutWidth sums position and width across a version's BOM
' header detail rows.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Layout.LayoutDetail
Imports RnD.BusinessLayer.EF.Layout.LayoutPreference
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums
Imports RnD.Messages.Interfaces.Enums
Imports RnD.Model.EF
Imports LorriVio.Logger
Imports RnD.Common
Imports RnD.BusinessLayer.EF.Preference

Namespace Layout

  Partial Public Class Layout
    Inherits Base.BusinessObject
    Implements ILayout

#Region "Public Interface Methods"


#Region "Create new version"


    Public Function CreateNewVersion(ByVal aLayoutId As Decimal?, ByVal aLayoutVersion As Decimal?) As LayoutFullDTO Implements ILayout.CreateNewVersion
      ' Nullable arguments are unwrapped with .Value, so a Nothing id or version throws
      ' InvalidOperationException before any lookup.
      Dim layout As LayoutFullDTO = GetFull(aLayoutId.Value, aLayoutVersion.Value)
      If layout Is Nothing Then
        Throw New Exception(String.Format(GetTranslatedException("GetLayoutFailed")))
      Else
        ' Effective dates are cleared so the copy does not inherit the source version's validity
        ' window.
        layout.EffectiveFrom = Nothing
        layout.EffectiveTill = Nothing
        ' The source version is kept because InsertLayout receives it alongside the new version.
        Dim initialVersion As Decimal? = layout.ObjectVersion
        layout.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RndvLy)(aLayoutId.Value)
        ' A result below 2 is rejected, since a new version must follow at least version 1.
        If layout.ObjectVersion < 2 Then
          Throw New Exception(GetTranslatedException("GetMaxVersionLayout"))
        Else
          InsertLayout(layout, initialVersion, Nothing)
          ' Each collection is passed with an empty second list, so every copied row is written
          ' under the new id and version.
          LayoutDetails.Update(layout.LayoutDetails.ToList(), New List(Of LayoutDetailDTO), layout.ID, layout.ObjectVersion, layout.LayoutType)
          BomHeaderLayoutDetails.Update(layout.BomHeaderLayoutDetails.ToList(), New List(Of BomHeaderLayoutDetailDTO), layout.ID, layout.ObjectVersion, layout.LayoutType)
          LayoutPreferences.Update(layout.Preferences.ToList(), New List(Of LayoutPreferenceDTO), layout.ID.Value, layout.ObjectVersion.Value)
        End If
        ' Translations are copied from the source id and version to the new ones. This is reached
        ' only when no exception was thrown above.
        AddTranslationsToGridLayoutHeaders(aLayoutId, aLayoutVersion, layout.ID, layout.ObjectVersion)
        AddTranslationsToBomHeaderLayoutHeaders(aLayoutId, aLayoutVersion, layout.ID, layout.ObjectVersion)
        ' Standard property translations are copied only when versions were skipped. For example,
        ' copying version 3 when the next free version is 6 gives 6 − 3 = 3 > 1, while copying the
        ' latest version 5 gives 1 and skips this step.
        If layout.ObjectVersion - aLayoutVersion > 1 Then
          AddTranslationsToStandardProperties(aLayoutId, aLayoutVersion, layout.ObjectVersion)
        End If
        Return layout
      End If
    End Function
#End Region

#Region "Tasks of same type"
    Public Function GetLayoutDetailsForTaskType(ByVal aType As String, ByVal aShortDescription As String, ByVal aPreference As String) As IQueryable(Of LayoutDetailDTO) Implements ILayout.GetLayoutDetailsForTaskType
      ' Only the first row returned by the preference function is used. Its PREF_VALUE must parse
      ' as a decimal layout id.
      Dim userPreference As RndfGetUsTkPrefList_Result = Session.Context.RndfGetUsTkPrefList(aType, aShortDescription, aPreference).FirstOrDefault()
      If userPreference Is Nothing Then
        Throw New BusinessException(String.Format(GetTranslatedException("PreferenceTaskTypeNotFound"), aType, aPreference))
      Else
        Dim layoutId As Decimal
        If Decimal.TryParse(userPreference.PREF_VALUE, layoutId) Then
          Dim layoutInfo As LayoutHeaderDTO = GetActiveLayout(layoutId)
          If layoutInfo IsNot Nothing Then
            ' ToList materialises the details, so the returned IQueryable runs in memory rather
            ' than against the open context.
            Return GetLayoutDetails(layoutInfo.ID.Value, layoutInfo.ObjectVersion.Value).ToList().AsQueryable()
          Else
            Throw New BusinessException(String.Format(GetTranslatedException("LayoutTaskTypeNotFound"), aType, aPreference))
          End If
        Else
          Throw New BusinessException(String.Format(GetTranslatedException("PreferenceTaskTypeFailed"), aType, aPreference))
        End If
      End If
    End Function

    Public Function GetLayoutDetailsForTaskType(ByVal aType As String, ByVal aTaskid As Decimal, ByVal aPreference As String) As IQueryable(Of LayoutDetailDTO) Implements ILayout.GetLayoutDetailsForTaskType
      ' Only an active task is accepted. Its short description is then handed to the
      ' description-based overload, so both overloads resolve the preference identically.
      Dim task As RndvTk = Session.Context.RndvTk.FirstOrDefault(Function(ix) ix.TK = aTaskid AndAlso ix.ACTIVE = NullableBool.True)
      If task IsNot Nothing Then
        Dim taskShortDesc As String = task.SHORT_DESC
        Return GetLayoutDetailsForTaskType(aType, taskShortDesc, aPreference)
      Else
        Throw New BusinessException(String.Format(GetTranslatedException("TaskTypeNotFound")))
      End If
    End Function

    Public Function GetLayoutForTaskType(ByVal aType As String, ByVal aShortDescription As String, ByVal aPreference As String) As LayoutHeaderDTO Implements ILayout.GetLayoutForTaskType
      ' A parse or lookup failure surfaces as the BusinessException raised by
      ' GetLayoutIdForTaskType or GetActiveLayout.
      Dim layoutId = GetLayoutIdForTaskType(aType, aShortDescription, aPreference)
      Return GetActiveLayout(layoutId)
    End Function

    ''' <summary>
    ''' Mirrors the preference lookup in GetLayoutDetailsForTaskType but stops at the parsed id
    ''' without checking that an active layout exists.
    ''' </summary>
    Public Function GetLayoutIdForTaskType(ByVal aType As String, ByVal aShortDescription As String, ByVal aPreference As String) As Decimal Implements ILayout.GetLayoutIdForTaskType
      Dim userPreference As RndfGetUsTkPrefList_Result = Session.Context.RndfGetUsTkPrefList(aType, aShortDescription, aPreference).FirstOrDefault()
      If userPreference Is Nothing Then
        Throw New BusinessException(String.Format(GetTranslatedException("PreferenceTaskTypeNotFound"), aType, aPreference))
      Else
        Dim layoutId As Decimal
        If Decimal.TryParse(userPreference.PREF_VALUE, layoutId) Then
          Return layoutId
        Else
          Throw New BusinessException(String.Format(GetTranslatedException("PreferenceTaskTypeFailed"), aType, aPreference))
        End If
      End If
    End Function
#End Region

    Public Function GetLayoutDefinitionFromPreference(ByVal aPrefType As String, ByVal aPreference As String) As LayoutHeaderDTO Implements ILayout.GetLayoutDefinitionFromPreference
      ' Uses the user-level preference function, which takes no task description. Its rows share
      ' the result type of the task preference function.
      Dim userPreference As RndfGetUsTkPrefList_Result = Session.Context.RndfGetUsPrefList(aPrefType, aPreference).FirstOrDefault()
      If userPreference Is Nothing Then
        Throw New BusinessException(String.Format(GetTranslatedException("PreferenceTaskTypeNotFound"), aPrefType, aPreference))
      Else
        Dim layoutId As Decimal
        If Decimal.TryParse(userPreference.PREF_VALUE, layoutId) Then
          Dim layoutInfo As LayoutHeaderDTO = GetActiveLayout(layoutId)
          If layoutInfo Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("LayoutTaskTypeNotFound"), aPrefType, aPreference))
          Else
            Return layoutInfo
          End If
        Else
          Throw New BusinessException(String.Format(GetTranslatedException("PreferenceTaskTypeFailed"), aPrefType, aPreference))
        End If
      End If
    End Function


    Public Function GetLayoutDetailsFromPreference(ByVal aPrefType As String, ByVal aPreference As String) As IQueryable(Of LayoutDetailDTO) Implements ILayout.GetLayoutDetailsFromPreference
      Dim layoutDefinition As LayoutHeaderDTO = GetLayoutDefinitionFromPreference(aPrefType, aPreference)
      ' The definition's ID and ObjectVersion are assumed non-null;
      ' GetLayoutDefinitionFromPreference throws instead of returning Nothing.
      Return GetLayoutDetails(layoutDefinition.ID.Value, layoutDefinition.ObjectVersion.Value).ToList().AsQueryable()
    End Function
#End Region

#Region "Public Methods"
    Public Function GetActiveLayout(ByVal aId As Decimal) As LayoutHeaderDTO Implements ILayout.GetActiveLayout

      ' A layout id can have several versions. Only the row flagged active is taken, so the
      ' returned header carries the version currently in use.
      Dim layoutDB As RndvLy = Session.Context.RndvLy.FirstOrDefault(Function(ix) ix.LY = aId AndAlso
                                   ix.ACTIVE = NullableBool.True)

      If layoutDB Is Nothing Then
        Throw New BusinessException(GetTranslatedException("LayoutNotFound"))
      Else
        Dim layoutInfo As New LayoutHeaderDTO
        ' The header DTO is filled by CustomMapper from the view row, not by manual property
        ' copies.
        Common.CustomMapper.Map(layoutDB, layoutInfo)
        Return layoutInfo
      End If
    End Function


    Public Function GetLayoutDetailsBasedOnId(ByVal aId As Decimal) As List(Of LayoutDetailDTO) Implements ILayout.GetLayoutDetailsBasedOnId
      Dim layout As LayoutHeaderDTO = GetActiveLayout(aId)
      ' Resolves the active version first, then loads the details for that exact id and version
      ' pair.
      Return GetLayoutDetails(layout.ID.Value, layout.ObjectVersion.Value).ToList()
    End Function

    Public Function GetBomHeaderLayoutWidth(ByVal aLayoutTypeId As Decimal, ByVal aLayoutTypeVersion As Decimal) As Decimal Implements ILayout.GetBomHeaderLayoutWidth
      ' Width is the furthest right edge over all BOM header detail rows of one layout version.
      ' For example, rows at POS_X 0 width 30 and POS_X 40 width 25 give max(30, 65) = 65.
      Dim numberOfColumns = (From x In Session.Context.RndvLyBomHeaderDetails
                             Where x.LY = aLayoutTypeId AndAlso x.VERSION = aLayoutTypeVersion).Max(Function(x) x.POS_X + x.DISP_WIDTH)
      If numberOfColumns IsNot Nothing Then
        ' A fixed 10 is added to the right edge, so the example above returns 75.
        Return numberOfColumns + 10
      Else
        ' When no rows match, the Max is Nothing, and Nothing converted to Decimal makes the
        ' function return 0.
        Return Nothing
      End If
    End Function

#End Region

  End Class
End Namespace
