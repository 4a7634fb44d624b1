' Manages chart type records (RndvCy rows) through the entity context held by Session, and
' assembles them into header and full DTOs. GetFull loads one row and fills in its attributes,
' access rights, styles and translations. CreateChartType builds an unsaved default DTO.
' UpdateChartType compares the edited DTO with the original, then either inserts or edits the row
' through the private helpers before syncing the child collections. CreateNewVersion copies a full
' DTO under the next version number. The three helper objects are created lazily and share this
' object's Session, so all their changes land in the same context.
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports Microsoft.VisualBasic.CompilerServices
Imports PostSharp
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ChartType
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.ChartType
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Runtime.CompilerServices

Namespace ChartType
Partial Public Class ChartType
  Inherits BusinessObject
  Implements IChartType

#Region "Properties"

  ''' <summary>
  ''' Created on first use and then reused for the life of this object. Styles and AccessRights
  ''' follow the same pattern, so every call in this class works on one helper instance bound to the
  ''' same Session.
  ''' </summary>
  Private mAttributes As ChartTypeAttributes
  Private ReadOnly Property Attributes() As ChartTypeAttributes
    Get
      If mAttributes Is Nothing Then
        mAttributes = New ChartTypeAttributes(Session)
      End If

      Return mAttributes
    End Get
  End Property

  Private mChartTypeAccessRights As ChartTypeAccessRights
  Private ReadOnly Property AccessRights() As ChartTypeAccessRights
    Get
      If mChartTypeAccessRights Is Nothing Then
        mChartTypeAccessRights = New ChartTypeAccessRights(Session)
      End If
      Return mChartTypeAccessRights
    End Get
  End Property

  Private mStyles As Style.Styles
  Private ReadOnly Property Styles() As Style.Styles
    Get
      If mStyles Is Nothing Then
        mStyles = New Style.Styles(Session)
      End If
      Return mStyles
    End Get
  End Property

#End Region

  ''' <summary>
  ''' The session passed to the base class is the Session that every query and insert below uses.
  ''' </summary>
  Friend Sub New(aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  ''' <summary>
  ''' Matches on both id and version; SingleOrDefault throws if more than one row matches and yields
  ''' Nothing if none does. Child collections are loaded only after the row is found.
  ''' </summary>
  Public Function GetFull(aChartTypeId As Decimal, aChartTypeVersion As Decimal) As ChartTypeFullDTO Implements IChartType.GetFull
    Dim lReturnDto As ChartTypeFullDTO = Session.Context.RndvCy _
                              .Where(Function(lCy) lCy.CY = aChartTypeId AndAlso lCy.VERSION = aChartTypeVersion) _
                              .Select(CustomMapper.RndvCy_FullDto) _
                              .SingleOrDefault()

    If lReturnDto Is Nothing Then Return Nothing

    lReturnDto.Attributes = Attributes.GetHeaders(lReturnDto.ID, lReturnDto.ObjectVersion)
    lReturnDto.AccessRights = AccessRights.GetHeaders(aChartTypeId, aChartTypeVersion)
    ' Style lookup depends on the VisualizationCustomFunction value read from the row, so it must
    ' run after the main select.
    lReturnDto.Styles = Styles.GetChartTypeStyles(lReturnDto.VisualizationCustomFunction, aChartTypeId, aChartTypeVersion)
    lReturnDto.Translations = MultiLanguage.GetTranslations(lReturnDto)
    lReturnDto.LocalizableProperties = MultiLanguage.GetProperties(lReturnDto)
    Return lReturnDto
  End Function

  ''' <summary>
  ''' A version of -1D means the active version. For example, GetHeader(5, -1D) finds any row with
  ''' CY 5, asks VersionValidator for its active version (say 3), and then loads CY 5 version 3. If
  ''' no row or no active version is found, aVersion stays -1D and the lookup below matches only a
  ''' row stored with that version.
  ''' </summary>
  Public Function GetHeader(aId As Decimal, aVersion As Decimal) As ChartTypeHeaderDTO Implements IChartType.GetHeader
    If aVersion = -1D Then
      Dim chart = Session.Context.RndvCy.FirstOrDefault(Function(x) x.CY = aId)
      If chart IsNot Nothing Then
        Dim chartId As Decimal = chart.CY
        Dim lActiveVersion = VersionValidator.TryGetActiveVersion(Of RndvCy)(chartId, aVersion)
        If lActiveVersion IsNot Nothing Then aVersion = lActiveVersion.Version
      End If
    End If

    Dim lEntity As RndvCy = Session.Context.RndvCy.FirstOrDefault(Function(x) x.CY = aId AndAlso x.VERSION = aVersion)

    If lEntity IsNot Nothing Then
      Dim dto As New ChartTypeHeaderDTO
      CustomMapper.Map(lEntity, dto)
      Return dto
    End If

    Return Nothing
  End Function
#Region "Create new version"
  ''' <summary>
  ''' Both arguments must carry values, because .Value throws on an empty Nullable. The loaded full
  ''' DTO becomes the new version: its effective dates are cleared and its version number is
  ''' replaced.
  ''' </summary>
  Friend Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As ChartTypeFullDTO Implements IChartType.CreateNewVersion

    Dim lNewVersionDTO As ChartTypeFullDTO = GetFull(aId.Value, aVersion.Value)

    If lNewVersionDTO Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("GetChartTypeFailed")))

    lNewVersionDTO.EffectiveFrom = Nothing
    lNewVersionDTO.EffectiveTill = Nothing

    ' The source version is kept before ObjectVersion is overwritten, so that InsertChartType can
    ' record it as the base version in the audit description.
    Dim lOldVersion As Decimal? = lNewVersionDTO.ObjectVersion
    lNewVersionDTO.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RndvCy)(aId.Value)
    ' A next version below 2 is rejected with the same translated message used when the source is
    ' missing.
    If lNewVersionDTO.ObjectVersion < 2 Then
      Throw New BusinessException(String.Format((GetTranslatedException("GetChartTypeFailed"))))

    End If
    InsertChartType(lNewVersionDTO, lOldVersion)
    ' The new row is fetched again so that attributes can link to the entity. Each child Update
    ' receives an empty old list, so every attribute, access right and style of the source is
    ' added to the new version.
    Dim lNewCyEntity As RndvCy = Session.Context.RndvCy.FindFast(Session.Context, lNewVersionDTO.ID, lNewVersionDTO.ObjectVersion)
    Attributes.Update(lNewVersionDTO.Attributes.ToList, New List(Of AttributeDTO), lNewCyEntity)
    AccessRights.Update(lNewVersionDTO.AccessRights, New List(Of AccessRightDTO), lNewVersionDTO.ID, lNewVersionDTO.ObjectVersion)
    Styles.Update(lNewVersionDTO.Styles, New List(Of StyleDto), lNewVersionDTO.ID, lNewVersionDTO.ObjectVersion)
    ' Translations are copied only when the new number is more than one above the source. For
    ' example, source 2 and next 5 copies; source 2 and next 3 does not.
    If lNewVersionDTO.ObjectVersion - aVersion > 1 Then
      AddTranslationsToStandardProperties(aId, aVersion, lNewVersionDTO.ObjectVersion)
    End If
    Return lNewVersionDTO
  End Function

#End Region

#Region "GetEditableVersion"
  ''' <summary>
  ''' Returns the row for this id that allows modification and is not active, mapped without child
  ''' collections. SingleOrDefault throws if several such rows exist and returns Nothing if there
  ''' are none.
  ''' </summary>
  Friend Function GetEditableVersion(aId As Decimal?) As ChartTypeFullDTO Implements IChartType.GetEditableVersion
    Dim lEntity As RndvCy = Session.Context.RndvCy.SingleOrDefault(Function(x) x.CY = aId.Value AndAlso x.ALLOW_MODIFY = RnD.Common.Enums.AllowModify.Yes AndAlso x.ACTIVE = NullableBool.False)
    Dim lResultDto As ChartTypeFullDTO = Nothing
    If lEntity IsNot Nothing Then
      lResultDto = New ChartTypeFullDTO
      CustomMapper.Map(lEntity, lResultDto)
    End If
    Return lResultDto
  End Function

#End Region
#Region "UpdateChartType"
  ''' <summary>
  ''' Persists edits by comparing the new DTO with the old one. A DTO with version 1 and ID 0 counts
  ''' as a new object and is given an id from the sequence. lCounter then makes the old child lists
  ''' count as empty, so every child is inserted.
  ''' </summary>
  Friend Sub UpdateChartType(aNewChartType As ChartTypeFullDTO, aOldChartType As ChartTypeFullDTO) Implements IChartType.UpdateChartType
    Dim lCompareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ChartTypeFullDTO))
    Dim lCounter = False
    If aNewChartType.ObjectVersion.Value = 1 AndAlso aNewChartType.ID.Value = 0 Then
      aNewChartType.ID = SequenceGenerator.GetSequence(Of RndvCy)()
      lCounter = True
    Else
      '----related entity  RndvCy 
      Dim lReadOnlyItem = (From lSt In Session.Context.RndvCy
                           Where If(lSt.CY = aOldChartType.ID AndAlso
                                    lSt.VERSION = aOldChartType.ObjectVersion, False)
                           Select New HasComputedAllowModify With {
                               .StatusAllowModify = lSt.ALLOW_MODIFY,
                               .AccessRight = lSt.AR}).SingleOrDefault()

      ' For an existing row whose computed AllowModify is not Yes, the only permitted change is to
      ' translations by a user with Write access. In that case the method updates translations and
      ' returns early, skipping every step below. Any other case throws ReadOnlyItem.
      If lReadOnlyItem IsNot Nothing Then
        If lReadOnlyItem.AllowModify <> RnD.Common.Enums.AllowModify.Yes Then
          If lReadOnlyItem.AccessRight = RnD.Common.Enums.AccessRight.Write Then

            Dim lTranslationDifferences = lCompareLogic.Compare(aNewChartType.Translations, aOldChartType.Translations).Differences
            If lTranslationDifferences.Any Then
              MultiLanguage.UpdateTranslations(aNewChartType)
              Exit Sub
            End If
          End If
          Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
        End If
      End If
    End If
    ' The main row is inserted or edited only when the DTOs differ. Child collections and
    ' translations are synced below either way.
    Dim lResult As ComparisonResult = lCompareLogic.Compare(aNewChartType, aOldChartType)
    If lResult.Differences.Any Then UpdateOrAddChartTypeRecord(aNewChartType, aOldChartType, lResult)
    '----related entity RndvCy

    Dim lRndvCyEntity As RndvCy = Session.Context.RndvCy.FindFast(Session.Context, aNewChartType.ID, aNewChartType.ObjectVersion)
    ' The old lists are replaced with empty ones when the old side is null or the object is new,
    ' so the Update calls treat every new item as added.
    Attributes.Update(If(aNewChartType.Attributes IsNot Nothing, aNewChartType.Attributes.ToList,
                             New List(Of AttributeDTO)()),
                          If(aOldChartType.Attributes IsNot Nothing AndAlso Not lCounter, aOldChartType.Attributes.ToList(),
                             New List(Of AttributeDTO)()), lRndvCyEntity)
    AccessRights.Update(If(aNewChartType.AccessRights IsNot Nothing, aNewChartType.AccessRights, New List(Of AccessRightDTO)()),
                        If(aOldChartType.AccessRights IsNot Nothing AndAlso Not lCounter, aOldChartType.AccessRights, New List(Of AccessRightDTO)()),
                        aNewChartType.ID, aNewChartType.ObjectVersion)
    Styles.Update(If(aNewChartType.Styles IsNot Nothing, aNewChartType.Styles, New List(Of StyleDto)()),
                  If(aOldChartType.Styles IsNot Nothing AndAlso Not lCounter, aOldChartType.Styles, New List(Of StyleDto)()),
                  aNewChartType.ID, aNewChartType.ObjectVersion)
    MultiLanguage.UpdateTranslations(aNewChartType)

  End Sub

#End Region

#Region "Create ChartType"
  ''' <summary>
  ''' Builds version 1 of a new chart type in memory from configured defaults. The base object
  ''' record gives the lifecycle and logging flag. That lifecycle's first transition out of state
  ''' 1000002D gives the starting state, whose ACTIVE and ALLOW_MODIFY flags are copied. The entity
  ''' is only mapped to the returned DTO; it is not added to the context.
  ''' </summary>
  Friend Function CreateChartType() As ChartTypeFullDTO Implements IChartType.CreateChartType
    Dim lReturnDto As New ChartTypeFullDTO
    Dim lNewChartTypeEntity As New RndvCy
    Dim lDefaultBaseObject As RndvObjects = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = RnD.Common.Enums.ObjectType.ChartType).Select(Function(lDef) lDef).FirstOrDefault()
    Dim lDefaultLifeCycle As RndvObjects = Session.Context.RndvObjects.Where(Function(lDefLc) lDefLc.OBJECT = RnD.Common.Enums.ObjectType.LifeCycle).FirstOrDefault()

    Dim lDefaultLifeCycleTransition As RndvLcTr = Session.Context.RndvLcTr.Where(Function(lSs) If(lSs.LC = lDefaultBaseObject.DEF_LC AndAlso
              lSs.SS_FROM = 1000002D, False)).Select(Function(lSs) lSs).FirstOrDefault()

    Dim lDefaultState As RndvSs = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lDefaultLifeCycleTransition.SS_TO).Select(Function(lFlags) lFlags).FirstOrDefault()

    Dim lDefaultChartTypeLifeCycle As RndvLc = Session.Context.RndvLc.Where(Function(lLifeCycle) If(lLifeCycle.LC = lDefaultBaseObject.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True, False)).Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault()

    ' Every default lookup above except lDefaultLifeCycle is dereferenced here without a null
    ' check. CH_LC is the only value that allows its row to be missing.
    lNewChartTypeEntity.ACTIVE = lDefaultState.ACTIVE
    lNewChartTypeEntity.AR = RnD.Common.Enums.AccessRight.Write
    lNewChartTypeEntity.ALLOW_MODIFY = lDefaultState.ALLOW_MODIFY
    lNewChartTypeEntity.LC = lDefaultBaseObject.DEF_LC
    lNewChartTypeEntity.LC_VERSION = lDefaultChartTypeLifeCycle.VERSION
    lNewChartTypeEntity.LOG_HS = lDefaultBaseObject.LOG_HS
    lNewChartTypeEntity.SS = lDefaultLifeCycleTransition.SS_TO
    lNewChartTypeEntity.INHERIT_AU = ThreeState.Yes '9.0.1 
    lNewChartTypeEntity.CH_LC = If(lDefaultLifeCycle Is Nothing, Nothing, lDefaultLifeCycle.DEF_LC)
    lNewChartTypeEntity.DATAPOINT_CNT = 30
    lNewChartTypeEntity.DATAPOINT_UNIT = Nothing
    lNewChartTypeEntity.XR_MEASUREMENTS = 1
    lNewChartTypeEntity.XR_MAX_CHARTS = 6
    ' The id is drawn from the sequence now, so the DTO returned already carries a real CY.
    lNewChartTypeEntity.CY = SequenceGenerator.GetSequence(Of RndvCy)()
    lNewChartTypeEntity.VERSION = 1


    CustomMapper.Map(lNewChartTypeEntity, lReturnDto)
    Dim accessRightManager = New AccessRight.AccessRightsManager(Session)
    lReturnDto.LifeCycleDescription = lDefaultChartTypeLifeCycle.NAME
    ' Access rights start from the initial set for this object type, and attributes start as an
    ' empty list rather than Nothing.
    lReturnDto.AccessRights = accessRightManager.GetInitialAccessRights(RnD.Common.Enums.ObjectType.ChartType)
    lReturnDto.Attributes = New List(Of AttributeDTO)
    Return lReturnDto
  End Function

#End Region

#Region "Get dataPoint units"
  ''' <summary>
  ''' Always returns a list holding the single unit "points".
  ''' </summary>
  Friend Function GetDataPointUnits() As List(Of String) Implements IChartType.GetDataPointUnits
    Dim lResult As List(Of String) = New List(Of String)
    lResult.Add("points")
    Return lResult
  End Function

#End Region


#Region "Private members"

  ''' <summary>
  ''' Looks up the row for the new DTO's id and version. If none exists, a row is inserted: as a new
  ''' object when the ids match, or as a new variant audited against the old DTO when they differ.
  ''' Otherwise the tracked entity is edited in place.
  ''' </summary>
  Private Sub UpdateOrAddChartTypeRecord(aNewChartType As ChartTypeFullDTO, aOldChartType As ChartTypeFullDTO, aComparisonResult As ComparisonResult)

    Dim lExistedCy As RndvCy = Session.Context.RndvCy.FindFast(Session.Context, aNewChartType.ID, aNewChartType.ObjectVersion)

    If lExistedCy Is Nothing Then
      ' Clearing the old access rights here makes the later AccessRights.Update in UpdateChartType
      ' treat every new access right as added to the inserted row.
      aOldChartType.AccessRights = New List(Of AccessRightDTO)
      If aNewChartType.ID = aOldChartType.ID Then
        InsertChartType(aNewChartType)
      Else
        InsertChartType(aNewChartType, , aOldChartType)
      End If

    Else
      Const LC_PROP_NAME As String = "ChartLifeCycleID"
      ' When the lifecycle id has changed, the lifecycle version is reset to that lifecycle's
      ' latest active version before mapping.
      If aComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals(LC_PROP_NAME)) Then
        Dim lNewLcLatestActiveVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(aNewChartType.ChartLifeCycleID, -1D)
        aNewChartType.ChartLifeCycleVersion = lNewLcLatestActiveVersion
      End If
      CustomMapper.Map(aNewChartType, lExistedCy)
      lExistedCy.INHERIT_AU = If(aNewChartType.InheritAttribute = ThreeState.NotSpecified, ThreeState.Yes, aNewChartType.InheritAttribute)
      lExistedCy.WHAT = What.Edit.ToString()
    End If


  End Sub

  ''' <summary>
  ''' Maps the DTO to a new entity, forces the initial configuration status and active lifecycle
  ''' versions, sets audit data, and adds the entity to the context without saving it.
  ''' </summary>
  Private Sub InsertChartType(aNewChartTypeDto As ChartTypeFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldChartTypeDto As ChartTypeFullDTO = Nothing)
    Dim lNewChartTypeEntity As New RndvCy
    Dim lOldEntity As RndvCy = New RndvCy

    CustomMapper.Map(aNewChartTypeDto, lNewChartTypeEntity)
    ' The duplicate check runs in a separate session from the factory. Short descriptions are
    ' compared case-insensitively against other ids only. For example, an existing "Xbar" with CY
    ' 7 blocks "XBAR" with CY 9, but not a new version of CY 7.
    Using lSession As ISession(Of RnDConnection) = SessionFactoryLocator.Factory.Create(Session)

      If lSession.Context.RndvCy.Where(Function(lCy) lCy.SHORT_DESC.ToLower() = lNewChartTypeEntity.SHORT_DESC.ToLower() AndAlso lCy.CY <> lNewChartTypeEntity.CY).Select(Function(lCy) lCy).Any() Then
        Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
      End If
    End Using
    ' Single throws if the initial configuration status row is missing or duplicated.
    Dim lSs As RndvSs = Session.Context.RndvSs.Where(Function(lState) lState.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS).Select(Function(lState) lState).Single()


    lNewChartTypeEntity.ALLOW_MODIFY = lSs.ALLOW_MODIFY
    lNewChartTypeEntity.ACTIVE = lSs.ACTIVE
    lNewChartTypeEntity.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS

    '9.2.x --- To eliminate the waring in audit method.
    Dim lActiveVersionLC As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewChartTypeEntity.LC, -1D)
    Dim lActiveVersionChartTypeLC As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewChartTypeEntity.CH_LC, -1D)

    lNewChartTypeEntity.LC_VERSION = lActiveVersionLC
    lNewChartTypeEntity.CH_LC_VERSION = lActiveVersionChartTypeLC
    ' A NotSpecified inherit setting is stored as Yes, the same rule UpdateOrAddChartTypeRecord
    ' applies.
    lNewChartTypeEntity.INHERIT_AU = If(aNewChartTypeDto.InheritAttribute = ThreeState.NotSpecified, ThreeState.Yes, aNewChartTypeDto.InheritAttribute)

    ' Only CreateNewVersion passes a base version. The audit description then records it under the
    ' new-version action.
    If aBaseEntityVersion.HasValue Then
      Dim lAdditionalProperties = New Dictionary(Of String, Object)()
      lAdditionalProperties.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription(), aBaseEntityVersion)
      lNewChartTypeEntity.SetAuditWhatDescription(What.NewVersion.GetDescription(), Session, , lAdditionalProperties)
    End If

    ' WHAT is assigned after the base-version audit step. On the new-version path, the entity
    ' therefore ends with WHAT set to NewObject even though its audit description was set for
    ' NewVersion.
    If aOldChartTypeDto Is Nothing Then
      lNewChartTypeEntity.WHAT = What.NewObject.ToString()
    Else
      lNewChartTypeEntity.WHAT = What.NewVariant.ToString()
      CustomMapper.Map(aOldChartTypeDto, lOldEntity)
      lNewChartTypeEntity.SetAuditWhatDescription(lNewChartTypeEntity.WHAT, Session, lOldEntity)
    End If

    Session.Context.RndvCy.AddFast(Session.Context, lNewChartTypeEntity)
  End Sub

  ''' <summary>
  ''' Copies every language row of the parent version to the new version, keeping the id, language,
  ''' descriptions and the seven rule texts. The new rows are only added to the context.
  ''' </summary>
  Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
    'Copying the translations of the previous version (the whole naming and description)
    Dim lTranslations As IQueryable(Of RndvCyLang) = Session.Context.RndvCyLang.Where(Function(x) x.CY = aParentID.Value AndAlso x.VERSION = aParentVersion.Value)

    For Each lTranslation As RndvCyLang In lTranslations
      Dim lAdditionalTranslation As New RndvCyLang With {
        .CY = lTranslation.CY,
        .VERSION = aCurrentVersion.Value,
        .LANG_ID = lTranslation.LANG_ID,
        .SHORT_DESC = lTranslation.SHORT_DESC,
        .DESCRIPTION = lTranslation.DESCRIPTION,
        .VALID_SQC_RULE1 = lTranslation.VALID_SQC_RULE1,
        .VALID_SQC_RULE2 = lTranslation.VALID_SQC_RULE2,
        .VALID_SQC_RULE3 = lTranslation.VALID_SQC_RULE3,
        .VALID_SQC_RULE4 = lTranslation.VALID_SQC_RULE4,
        .VALID_SQC_RULE5 = lTranslation.VALID_SQC_RULE5,
        .VALID_SQC_RULE6 = lTranslation.VALID_SQC_RULE6,
        .VALID_SQC_RULE7 = lTranslation.VALID_SQC_RULE7
      }
      Session.Context.RndvCyLang.Add(lAdditionalTranslation)
    Next
  End Sub

#End Region
End Class
End Namespace
