' Reads, creates, versions and saves plate types stored through an Entity Framework session, and
' edits the per-well grid of each plate type version. GetHeader is the base read: GetFull adds the
' child collections, and CreateNewVersion builds on GetFull to insert a copy under the next
' version number. UpdatePlateType compares a new DTO with the old one, writes the main row through
' UpdatePlateTypeRecord or InsertPlateType, and then passes new and old lists to each child
' helper. The grid side has two paths: GetPlateTypeDetailsData builds rows keyed "Cell0", "Cell1"…
' that match the column bindings from PopulateHeader, and UpdateDetails writes edited cells back.
' The child helpers, the session and the shared logger are the only state the methods share.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.BusinessLayer.Interfaces.PlateType
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.CustomFunctionTypes
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger

Namespace PlateType

  Partial Public Class PlateType
    Inherits BusinessObject
    Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType

    ''' <summary>
    ''' One logger for every instance, set once by the shared constructor and used only when a plate
    ''' header custom function fails.
    ''' </summary>
    Private Shared Log As LorriVio.Logger.ILog
    Shared Sub New()
      Log = LogManager.GetLogger(GetType(PlateType))
    End Sub

    ''' <summary>
    ''' Every query and change goes through the session passed here, so all helper objects below
    ''' work on the same context and are saved together.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

#Region " Private Properties "

    ''' <summary>
    ''' Each helper below is created on first use with this object's session and then reused for the
    ''' object's lifetime.
    ''' </summary>
    Private mPlateTypeInfoProfiles As PlateTypeInfoProfiles
    Private ReadOnly Property InfoProfiles() As PlateTypeInfoProfiles
      Get
        If (mPlateTypeInfoProfiles Is Nothing) Then
          mPlateTypeInfoProfiles = New PlateTypeInfoProfiles(Session)
        End If
        Return mPlateTypeInfoProfiles
      End Get
    End Property

    Private mPlateTypeWellDefinitions As PlateTypeWells
    Private ReadOnly Property WellDefinitions() As PlateTypeWells
      Get
        If (mPlateTypeWellDefinitions Is Nothing) Then
          mPlateTypeWellDefinitions = New PlateTypeWells(Session)
        End If
        Return mPlateTypeWellDefinitions
      End Get
    End Property

    Private mPlateTypeAttributes As PlateTypeAttributes
    Private ReadOnly Property Attributes() As PlateTypeAttributes
      Get
        If (mPlateTypeAttributes Is Nothing) Then
          mPlateTypeAttributes = New PlateTypeAttributes(Session)
        End If
        Return mPlateTypeAttributes
      End Get
    End Property

    Private mPlateTypeAccessRights As PlateTypeAccessRights
    Private ReadOnly Property AccessRights() As PlateTypeAccessRights
      Get
        If (mPlateTypeAccessRights Is Nothing) Then
          mPlateTypeAccessRights = New PlateTypeAccessRights(Session)
        End If
        Return mPlateTypeAccessRights
      End Get
    End Property

    Private mPlateTypeInfoProfileAttributes As PlateTypeInfoProfileAttributes
    Private ReadOnly Property PlateTypeInfoProfileAttributes() As PlateTypeInfoProfileAttributes
      Get
        If (mPlateTypeInfoProfileAttributes Is Nothing) Then
          mPlateTypeInfoProfileAttributes = New PlateTypeInfoProfileAttributes(Session)
        End If
        Return mPlateTypeInfoProfileAttributes
      End Get
    End Property

#End Region

#Region " Interface Implementation "

#Region " Get "

    ''' <summary>
    ''' Builds the full DTO from the header, then loads info profiles, well definitions,
    ''' translations and localizable properties for the same ID and version.
    ''' </summary>
    Friend Function GetFull(ByVal aPlateType As Decimal?, ByVal aPlateTypeVersion? As Decimal) As PlateTypeFullDTO Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.GetFull

      ' A header that was not found maps to Nothing, and then Nothing is returned with no child
      ' data loaded.
      Dim plt As PlateTypeFullDTO = Mapper.Map(Of PlateTypeHeaderDTO, PlateTypeFullDTO)(GetHeader(aPlateType, aPlateTypeVersion))
      If plt Is Nothing = False Then
        ' Attributes and access rights are left empty here; CreateNewVersion fills them itself
        ' from the stored headers.
        plt.Attributes = New List(Of AttributeDTO)
        plt.AccessRights = New List(Of AccessRightDTO)
        plt.InfoProfiles = InfoProfiles.GetFullRelations(plt.ID, plt.ObjectVersion)
        plt.WellDefinitions = WellDefinitions.GetFullRelations(plt.ID, plt.ObjectVersion)
        plt.Translations = MultiLanguage.GetTranslations(plt)
        plt.LocalizableProperties = MultiLanguage.GetProperties(plt)
        ' The stored code mask value is passed through the custom function resolver, so callers
        ' see its normalized short description rather than the raw stored value.
        plt.PlateCodeMask = Session.CustomFunctionResolver.NormalizeCustomFunctionShortDescription(Of BaseCodeMask)(plt.PlateCodeMask)
      End If

      Return plt

    End Function

    ''' <summary>
    ''' A version of -1 means "the active version". When no active version is found, -1 stays in
    ''' place and the query looks for a row stored with version -1.
    ''' </summary>
    Friend Function GetHeader(aPlateType? As Decimal, aPlateTypeVersion? As Decimal) As PlateTypeHeaderDTO Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.GetHeader
      If aPlateTypeVersion = -1 Then
        Dim valVersion = VersionValidator.TryGetActiveVersion(Of RndvPlt)(aPlateType.Value, aPlateTypeVersion.Value)

        If valVersion IsNot Nothing Then
          aPlateTypeVersion = valVersion.Version
        End If

      End If

      ' SingleOrDefault returns Nothing when no row matches and throws if the ID and version match
      ' more than one row.
      Return (From lPlt In Session.Context.RndvPlt
                 Where lPlt.PT = aPlateType AndAlso lPlt.VERSION = aPlateTypeVersion).Select(CustomMapper.RndvPlt_HeaderDto).SingleOrDefault
    End Function

    ''' <summary>
    ''' Copies a stored plate type version into a new version with the next free number, along with
    ''' its attributes, access rights, info profiles, well definitions and, when needed, its
    ''' translations.
    ''' </summary>
    Friend Function CreateNewVersion(ByVal aId? As Decimal, ByVal aVersion? As Decimal) As PlateTypeFullDTO Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.CreateNewVersion
      Dim plt As PlateTypeFullDTO = GetFull(aId, aVersion)

      ' GetFull returns Nothing for an unknown ID or version, so the copy cannot start without a
      ' source.
      If plt Is Nothing Then Throw New Exception(GetTranslatedException("GetPlateType"))

      ' GetFull leaves these lists empty, so the stored access rights and attributes of the source
      ' version are loaded here to be copied.
      plt.AccessRights = AccessRights.GetHeaders(aId.Value, aVersion.Value)
      plt.Attributes = Attributes.GetHeaders(aId.Value, aVersion.Value)
      plt.WellDefinitions = WellDefinitions.GetFullRelations(aId.Value, aVersion.Value)

      ' The effective dates are not carried over; the new version starts with none.
      plt.EffectiveFrom = Nothing
      plt.EffectiveTill = Nothing

      ' The source version number is kept because InsertPlateType records it in the audit text as
      ' the base version.
      Dim oldVersion As Decimal? = plt.ObjectVersion

      plt.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RndvPlt)(aId.Value)
      ' A new version number below 2 means no usable next version could be found, so the copy is
      ' stopped.
      If plt.ObjectVersion < 2 Then Throw New Exception(GetTranslatedException("GetMaxVersionPlateType"))

      ' Info profile counters are cleared so the new version does not continue the source
      ' version's counts.
      ResetAFCounters(plt)

      InsertPlateType(plt, oldVersion)

      ' The row just added is read back so that Attributes.Update can attach the attributes to the
      ' entity.
      Dim newPlt As RndvPlt = Session.Context.RndvPlt.FindFast(Session.Context, plt.ID, plt.ObjectVersion)

      ' Each child update gets an empty old list, so every copied entry is added under the new ID
      ' and version instead of being compared with existing ones.
      Attributes.Update(plt.Attributes.ToList, New List(Of AttributeDTO), newPlt)

      ' Only info profiles whose attribute list exists but is empty have their stored attribute
      ' headers loaded; a Nothing list is left as it is.
      For Each ip As PlateTypeInfoProfileFullDTO In plt.InfoProfiles
        If ip.Attributes IsNot Nothing AndAlso Not ip.Attributes.Any Then
          ip.Attributes = PlateTypeInfoProfileAttributes.GetHeaders(ip.PT, ip.Version, ip.IP, ip.IP_Version, ip.Sequence)
        End If
      Next

      InfoProfiles.Update(plt.InfoProfiles.ToList, New List(Of PlateTypeInfoProfileFullDTO), plt.ID, plt.ObjectVersion)
      AccessRights.Update(plt.AccessRights, New List(Of AccessRightDTO), plt.ID, plt.ObjectVersion)
      WellDefinitions.Update(plt.WellDefinitions.ToList, New List(Of PlateTypeWellDTO), plt.ID, plt.ObjectVersion)

      ' Translations are copied directly only when the new version is more than one step past the
      ' source; for example, copying version 2 into version 5 copies them, while copying version 4
      ' into version 5 does not.
      If plt.ObjectVersion - aVersion > 1 Then AddTranslationsToStandardProperties(aId, aVersion, plt.ObjectVersion)

      Return plt
    End Function

    ''' <summary>
    ''' Returns the one version of the plate type that may be modified and is not active. Nothing is
    ''' returned when there is none, and SingleOrDefault throws if there are several.
    ''' </summary>
    Friend Function GetEditableVersion(ByVal aId? As Decimal) As PlateTypeFullDTO Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.GetEditableVersion
      Dim lPlt As RndvPlt = Session.Context.RndvPlt.SingleOrDefault(Function(x) x.PT = aId.Value AndAlso
                                                                        x.ALLOW_MODIFY = AllowModify.Yes AndAlso
                                                                        x.ACTIVE = NullableBool.False)

      If lPlt IsNot Nothing Then
        Dim lRecord As New PlateTypeFullDTO
        CustomMapper.Map(lPlt, lRecord)
        Return lRecord
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' Checks across all plate types and versions whether any of them references the given info
    ''' profile.
    ''' </summary>
    Public Function HasInfoProfileAssigned(ByVal aInfoProfileId? As Decimal) As Boolean Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.HasInfoProfileAssigned
      Return Session.Context.RndvPltIp.Any(Function(x) x.IP = aInfoProfileId.Value)
    End Function

    ''' <summary>
    ''' Saves a plate type edit: it assigns an ID to a new record, blocks or limits changes to
    ''' read-only records, writes the main row, then syncs attributes, info profiles, well
    ''' definitions, access rights and translations.
    ''' </summary>
    Friend Sub UpdatePlateType(ByVal aNewPlateType As PlateTypeFullDTO, ByVal aOldPlateType As PlateTypeFullDTO) Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.UpdatePlateType

      Dim lOldPlateType As PlateTypeFullDTO = aOldPlateType
      Dim isNewPlateType As Boolean = False
      ' One comparer is used both for the translation-only check and for the full DTO comparison.
      Dim Comparer = CompareObjectsUtils.GetObjectComparer(GetType(PlateTypeFullDTO))

      'new record
      If aNewPlateType.ObjectVersion.Value = 1 AndAlso aNewPlateType.ID.Value = 0 Then
        ' Version 1 with ID 0 marks a record that was never saved, so the real ID is taken from
        ' the sequence before anything is written.
        aNewPlateType.ID = SequenceGenerator.GetSequence(Of RndvPlt)
        ResetAFCounters(aNewPlateType)
        isNewPlateType = True
      Else

        ' Reads the stored status and access right of the old version to decide whether it may be
        ' modified.
        Dim lPlateTypeComputed = (From lPlt In Session.Context.RndvPlt
                 Where lPlt.PT = lOldPlateType.ID AndAlso lPlt.VERSION = lOldPlateType.ObjectVersion
                 Select New HasComputedAllowModify() With {
                 .StatusAllowModify = lPlt.ALLOW_MODIFY,
                 .AccessRight = lPlt.AR
                      }).SingleOrDefault
        ' A missing stored row is not blocked here; only an existing row whose computed
        ' AllowModify is not Yes is limited.
        If lPlateTypeComputed IsNot Nothing AndAlso lPlateTypeComputed.AllowModify <> AllowModify.Yes Then

          ' With Write access on a read-only record, only translation changes are saved, and the
          ' method returns before the main row or children are touched.
          If lPlateTypeComputed.AccessRight = RnD.Common.Enums.AccessRight.Write Then
            'if the record has read only status the system only allows translation modifications.
            If Comparer.Compare(aNewPlateType.Translations, lOldPlateType.Translations).Differences.Any Then
              MultiLanguage.UpdateTranslations(aNewPlateType)
              Return
            Else
              ' A read-only record with no translation differences raises ReadOnlyItem, just as it
              ' does without Write access.
              Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
            End If
          Else
            Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
          End If
        End If
      End If

      ' The main row is written only when the comparer finds differences; child collections are
      ' synced either way.
      Dim comparisonResult = Comparer.Compare(aNewPlateType, lOldPlateType)

      If comparisonResult.Differences.Any Then
        UpdatePlateTypeRecord(aNewPlateType, comparisonResult, lOldPlateType)
      End If

      ' The entity is read after UpdatePlateTypeRecord, so it may be a row that was just inserted.
      Dim lPlateType As RndvPlt = Session.Context.RndvPlt.FindFast(Session.Context, aNewPlateType.ID, aNewPlateType.ObjectVersion)

      ' For a new plate type the old list is always empty, so every attribute is inserted rather
      ' than compared.
      Attributes.Update(If(aNewPlateType.Attributes IsNot Nothing, aNewPlateType.Attributes.ToList, New List(Of AttributeDTO)), If(lOldPlateType.Attributes IsNot Nothing AndAlso Not isNewPlateType, lOldPlateType.Attributes.ToList, New List(Of AttributeDTO)), lPlateType)

      ' This runs after Attributes.Update, so the info profile attributes it fills are the ones
      ' InfoProfiles.Update receives next.
      If isNewPlateType Then
        TryPopulateAttributes(aNewPlateType)
      End If

      InfoProfiles.Update(If(aNewPlateType.InfoProfiles IsNot Nothing, aNewPlateType.InfoProfiles.ToList, New List(Of PlateTypeInfoProfileFullDTO)), If(lOldPlateType.InfoProfiles IsNot Nothing AndAlso Not isNewPlateType, lOldPlateType.InfoProfiles.ToList, New List(Of PlateTypeInfoProfileFullDTO)), aNewPlateType.ID, aNewPlateType.ObjectVersion)
      WellDefinitions.Update(If(aNewPlateType.WellDefinitions IsNot Nothing, aNewPlateType.WellDefinitions.ToList, New List(Of PlateTypeWellDTO)), If(lOldPlateType.WellDefinitions IsNot Nothing AndAlso Not isNewPlateType, lOldPlateType.WellDefinitions.ToList, New List(Of PlateTypeWellDTO)), aNewPlateType.ID, aNewPlateType.ObjectVersion)
      ' UpdatePlateTypeRecord may have cleared the old access rights on this same object, and then
      ' every access right is treated as new.
      AccessRights.Update(If(aNewPlateType.AccessRights IsNot Nothing, aNewPlateType.AccessRights, New List(Of AccessRightDTO)), If(lOldPlateType.AccessRights IsNot Nothing AndAlso isNewPlateType = False, lOldPlateType.AccessRights, New List(Of AccessRightDTO)), aNewPlateType.ID, aNewPlateType.ObjectVersion)
      MultiLanguage.UpdateTranslations(aNewPlateType)

    End Sub

#End Region

#Region " Details "

    ''' <summary>
    ''' Writes edited grid cells back: each cell updates, removes or adds its well at its row and
    ''' column, and its cell assignments are always replaced.
    ''' </summary>
    Friend Sub UpdateDetails(ByVal aPlateTypeId As Decimal, ByVal aPlateTypeVersion As Decimal, ByVal aModel As PlateTypeDetailsDataDTO) Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.UpdateDetails
      For Each row As PlateTypeDetailsRowDTO In aModel.Rows

        Dim lCellsList As Dictionary(Of String, PlateTypeWellGridDTO) = row.Cells

        For Each el In lCellsList
          Dim lCell = el.Value

          ' Wells are found by plate type, version, row number and column number.
          Dim lPltWell As RndvPltWell = Session.Context.RndvPltWell.FindFast(Session.Context, aPlateTypeId, aPlateTypeVersion, lCell.RowNumber, lCell.ColumnNumber)

          ' An existing well is updated, or removed when its well type was cleared. A missing well
          ' is added only when a well type was chosen, so an empty untouched cell creates nothing.
          If lPltWell IsNot Nothing Then
            UpdatePlateTypeWell(lPltWell, lCell)
          ElseIf lCell.WellType IsNot Nothing Then
            AddPlateTypeWell(aPlateTypeId, aPlateTypeVersion, lCell)
          End If

          ' This runs for every cell, whether or not a well exists, so an empty cell clears any
          ' leftover assignments at its position.
          UpdatePlateTypeCells(aPlateTypeId, aPlateTypeVersion, lCell.RowNumber, lCell.ColumnNumber, lCell.AssignedCells)

        Next
      Next

    End Sub

    ''' <summary>
    ''' A cell with no well type deletes the stored well; otherwise all editable fields are copied
    ''' from the grid cell.
    ''' </summary>
    Private Sub UpdatePlateTypeWell(ByVal aPltWell As RndvPltWell, ByVal aValues As PlateTypeWellGridDTO)
      If (aValues.WellType Is Nothing) Then
        ' WHAT is set before Remove so that the row carries the delete marker.
        aPltWell.WHAT = What.DELETE.GetDescription
        Session.Context.RndvPltWell.Remove(aPltWell)
      Else
        aPltWell.WELL_TP = aValues.WellType
        aPltWell.IDENTIFICATION = aValues.Identification
        aPltWell.MT = aValues.MethodDefinitionId
        aPltWell.MT_VERSION = aValues.MethodDefinitionVersion
        aPltWell.MT_SEQ = aValues.MethodSequence
        aPltWell.ST = aValues.SampleTypeId
        aPltWell.ST_VERSION = aValues.SampleTypeVersion
        aPltWell.FIXED_POSITION = aValues.FixedPosition
        aPltWell.WHAT = What.EDIT.GetDescription
      End If

    End Sub

    ''' <summary>
    ''' Replaces the assignments at one coordinate: all stored rows are removed, then one row is
    ''' added for each cell in aCells. Passing Nothing only clears them.
    ''' </summary>
    Private Sub UpdatePlateTypeCells(ByVal aPlateTypeID As Decimal, ByVal aPlateTypeVersion As Decimal, ByVal aRowNumber As Decimal, ByVal aColumnNumber As Decimal, ByVal aCells As IEnumerable(Of PlateTypeWellGridCellDTO))

      Dim oldCells As List(Of RndvPltMtCells) = (From x In Session.Context.RndvPltMtCells
                                                 Where x.PT = aPlateTypeID AndAlso
                                                       x.VERSION = aPlateTypeVersion AndAlso
                                                       x.X_COORDINATE = aRowNumber AndAlso
                                                       x.Y_COORDINATE = aColumnNumber).ToList

      If oldCells.Count > 0 Then
        For Each oldCell In oldCells
          oldCell.WHAT = What.REMOVE.GetDescription
          Session.Context.RndvPltMtCells.Remove(oldCell)
        Next
      End If

      If aCells IsNot Nothing Then
        For Each newCell In aCells
          Dim newCellAssignment As New RndvPltMtCells With {
            .PT = aPlateTypeID,
            .VERSION = aPlateTypeVersion,
            .X_COORDINATE = aRowNumber,
            .Y_COORDINATE = aColumnNumber,
            .CELL = newCell.Cell
          }
          newCellAssignment.WHAT = What.ADD.GetDescription
          Session.Context.RndvPltMtCells.AddFast(Session.Context, newCellAssignment)
        Next

      End If

    End Sub

    ''' <summary>
    ''' Inserts a new well from a grid cell. UpdateDetails calls it only when WellType has a value,
    ''' which WellType.Value below relies on.
    ''' </summary>
    Private Sub AddPlateTypeWell(ByVal aPlateTypeId As Decimal, ByVal aPlateTypeVersion As Decimal, ByVal aValues As PlateTypeWellGridDTO)
      Dim lWellTypeStyle As String
      Dim lNewPltWell As New RndvPltWell With {
        .PT = aPlateTypeId,
        .VERSION = aPlateTypeVersion,
        .X_COORDINATE = aValues.RowNumber,
        .Y_COORDINATE = aValues.ColumnNumber,
        .WELL_TP = aValues.WellType,
        .IDENTIFICATION = aValues.Identification,
        .ST = aValues.SampleTypeId,
        .ST_VERSION = aValues.SampleTypeVersion,
        .MT = aValues.MethodDefinitionId,
        .MT_VERSION = aValues.MethodDefinitionVersion,
        .MT_SEQ = aValues.MethodSequence,
        .FIXED_POSITION = aValues.FixedPosition
      }

      ' The well type's description is looked up for the audit text; an unknown type gives an
      ' empty string instead of Nothing.
      lWellTypeStyle = (From x In Session.Context.RndvWellType
                        Where x.WELL_TP = aValues.WellType.Value
                        Select x.DESCRIPTION).FirstOrDefault
      ' These names and values are passed to SetAuditWhatDescription to build the audit text of
      ' the insert.
      Dim lValuesChanged As New Dictionary(Of String, Object) From {
        {"WELL_TP", If(lWellTypeStyle, String.Empty)},
        {"ST_SHORT_DESC", aValues.SampleTypeShortDescription},
        {"MT_SHORT_DESC", aValues.MethodDefinitionShortDescription}
      }
      lNewPltWell.WHAT = What.INSERT.ToString
      lNewPltWell.SetAuditWhatDescription(lNewPltWell.WHAT, Session, Nothing, lValuesChanged)
      Session.Context.RndvPltWell.AddFast(Session.Context, lNewPltWell)

    End Sub

    ''' <summary>
    ''' Builds the grid model for one plate type version: one row per plate row from 1 to MaxRows,
    ''' each with MaxColumns cells keyed "Cell0", "Cell1"…, filled from the stored wells or left
    ''' blank.
    ''' </summary>
    Public Function GetPlateTypeDetailsData(ByVal aPlateTypeId As Decimal, ByVal aPlateTypeVersion As Decimal) As PlateTypeDetailsDataDTO Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.GetPlateTypeDetailsData
      ' The header supplies MaxRows and MaxColumns, which set the grid size whatever wells are
      ' stored.
      Dim lPlt As PlateTypeHeaderDTO = GetHeader(aPlateTypeId, aPlateTypeVersion)
      Dim lKvp As New PlateTypeDetailsDataDTO
      ' Cell assignments are loaded eagerly with the wells because they are read for each well
      ' below.
      Dim lPlateTypeWells = (From plwell As RndvPltWell In Session.Context.RndvPltWell
                             Where plwell.PT = aPlateTypeId And
                                    plwell.VERSION = aPlateTypeVersion
                             Select plwell).Include(Function(lPlSc) lPlSc.RndvPltMtCells).ToList


      ' Maps each row number to that row's cells, keyed by "Cell" plus the zero-based column
      ' index.
      Dim GridModel As New Dictionary(Of Decimal, Dictionary(Of String, PlateTypeWellGridDTO))
      For Each model As RndvPltWell In lPlateTypeWells
        Dim dto As New PlateTypeWellGridDTO With {
          .RowNumber = model.X_COORDINATE,
          .ColumnNumber = model.Y_COORDINATE,
          .MethodDefinitionId = model.MT,
          .MethodDefinitionVersion = model.MT_VERSION,
          .MethodSequence = model.MT_SEQ,
          .SampleTypeId = If(model.ST Is Nothing, 0, model.ST),
          .SampleTypeVersion = model.ST_VERSION,
          .FixedPosition = model.FIXED_POSITION,
          .Identification = model.IDENTIFICATION,
          .WellType = model.WELL_TP
      }

        ' get short description for sample type
        If model.ST > 0 Then
          Dim lSampleType As SampleTypeRecord
          ' A stored version of -1 is resolved to the active or default sample type version before
          ' the record is read.
          If model.ST_VERSION = -1 Then
            Dim vercheck = VersionValidator.TryGetActiveOrDefaultVersion(Of SampleTypeRecord)(model.ST.Value, -1, True).Version
            lSampleType = Session.Context.RndvSt.FindFast(Session.Context, model.ST, vercheck)
          Else
            lSampleType = Session.Context.RndvSt.FindFast(Session.Context, model.ST, model.ST_VERSION)
          End If
          dto.SampleTypeShortDescription = lSampleType.SHORT_DESC
        End If

        'get short description for method definition
        If model.MT > 0 Then
          Dim lMethod As RndvMt
          ' Method versions follow the same -1 rule as sample types.
          If model.MT_VERSION = -1 Then
            Dim vercheck = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvMt)(model.MT.Value, -1, True).Version
            lMethod = Session.Context.RndvMt.FindFast(Session.Context, model.MT, vercheck)
          Else
            lMethod = Session.Context.RndvMt.FindFast(Session.Context, model.MT, model.MT_VERSION)
          End If
          dto.MethodDefinitionShortDescription = lMethod.SHORT_DESC

          'get assigned cells
          Dim cells As New List(Of PlateTypeWellGridCellDTO)
          ' Each stored assignment is kept only if the method still defines that cell; any other
          ' assignment is left out of the grid.
          For Each well As RndvPltMtCells In model.RndvPltMtCells
            Dim lcell As RndvMtCell = (From mtC In lMethod.RndvMtCell
                                      Where mtC.CELL = well.CELL).FirstOrDefault

            If lcell IsNot Nothing Then
              ' DSP_TITLE is shown when it is set, otherwise CELL_SHORT_DESC.
              Dim celldto As New PlateTypeWellGridCellDTO With {
                  .RowNumber = well.X_COORDINATE,
                  .ColumnNumber = well.Y_COORDINATE,
                  .Cell = well.CELL,
                  .CellDescription = If(lcell.DSP_TITLE, lcell.CELL_SHORT_DESC)
                }

              cells.Add(celldto)
            End If

          Next
          dto.AssignedCells = cells

        End If

        If model.WELL_TP > 0 Then


          ' {0} is replaced by the well type's colour to draw an inset 3px border on all four
          ' sides.
          Dim lstyle = "box-shadow: inset -3px 0 0 {0}, inset 0 -3px 0 {0}, inset 3px 0 0 {0}, inset 0 3px 0 {0};"
          Dim lWellTypeStyle As String = Session.Context.RndvWellType.FindFast(Session.Context, model.WELL_TP).STYLE
          Dim lColor As String = String.Empty

          If Not lWellTypeStyle Is Nothing Then
            ' STYLE is read as "KEY:VALUE" pairs split by ";". Only a key exactly equal to "COLOR"
            ' counts, with no trimming or case change, and a later COLOR entry replaces an earlier
            ' one. For example, "COLOR:red;X:1" gives "red".
            Dim lStyles = lWellTypeStyle.Split(";"c)

            For i As Integer = 0 To lStyles.Length - 1
              Dim lKeyValue = lStyles(i).Split(":"c)

              If lKeyValue.Length > 1 Then
                If (lKeyValue.ElementAt(0) = "COLOR") Then lColor = lKeyValue.ElementAt(1)
              End If
            Next

            If lColor IsNot String.Empty Then dto.Style = String.Format(lstyle, lColor)
          End If

        End If

        ' Position keys: row 2, column 3 goes under GridModel(2) as "Cell2", which matches the
        ' zero-based DataObject binding built in PopulateHeader.
        Dim lRowNumber = dto.RowNumber
        Dim lColNumber = dto.ColumnNumber
        Dim lCellNr = "Cell" & (lColNumber - 1).ToString

        ' Coordinates must be unique within a version, since Dictionary.Add throws on a repeated
        ' cell key.
        If GridModel.ContainsKey(lRowNumber) Then
          GridModel(lRowNumber).Add(lCellNr, dto)
        Else
          Dim lCells As New Dictionary(Of String, PlateTypeWellGridDTO)
          lCells.Add(lCellNr, dto)
          GridModel.Add(lRowNumber, lCells)
        End If

      Next

      ' The row header labels come from the plate header custom function, which is resolved once
      ' for all rows.
      Dim lPlateHeader As IPlateHeader = GetPlateTypeDetailsHeader(aPlateTypeId, aPlateTypeVersion)

      Dim lRows As New List(Of PlateTypeDetailsRowDTO)

      ' Rows with stored wells have their missing columns filled with blank cells; rows without
      ' wells are built entirely from blank cells. Either way every row has exactly MaxColumns
      ' keys.
      For r As Decimal = 1 To lPlt.MaxRows
        Dim row As New PlateTypeDetailsRowDTO
        If GridModel.ContainsKey(r) Then
          Dim lCells As Dictionary(Of String, PlateTypeWellGridDTO) = GridModel(r)
          row.Cells = lCells

          For c As Decimal = 1 To lPlt.MaxColumns

            Dim ColNr = "Cell" & (c - 1).ToString

            If row.Cells.ContainsKey(ColNr) = False Then
              Dim CellDto As New PlateTypeWellGridDTO With {.ColumnNumber = c, .RowNumber = r}
              row.Cells.Add(ColNr, CellDto)
            End If

          Next
        Else

          row.Cells = New Dictionary(Of String, PlateTypeWellGridDTO)
          For c As Decimal = 1 To lPlt.MaxColumns

            Dim ColNr = "Cell" & (c - 1).ToString
            Dim CellDto As New PlateTypeWellGridDTO With {.ColumnNumber = c, .RowNumber = r}
            row.Cells.Add(ColNr, CellDto)

          Next

        End If

        ' Row 1 takes the header entry at index 0, so the header must have at least MaxRows
        ' entries.
        row.RowHeaderPlate = lPlateHeader.Rows(CInt(r - 1))

        lRows.Add(row)

      Next

      lKvp.Rows = lRows
      Return lKvp
    End Function

    Public Function GetPlateTypeDetailsHeaders(ByVal aPlateTypeId As Decimal, ByVal aPlateTypeVersion As Decimal) As RnDSuiteMatrixHeaderDTO Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.GetPlateTypeDetailsHeaders
      Dim lPltHeader As IPlateHeader = GetPlateTypeDetailsHeader(aPlateTypeId, aPlateTypeVersion)

      Return PopulateHeader(lPltHeader)
    End Function

    ''' <summary>
    ''' Creates one read-only, visible column header per label from the plate header, bound to
    ''' "Cells.Cell0", "Cells.Cell1"… in the same order.
    ''' </summary>
    Friend Function PopulateHeader(ByVal aHeaderItems As IPlateHeader) As RnDSuiteMatrixHeaderDTO
      Dim lHeader As New RnDSuiteMatrixHeaderDTO With {
        .Columns = New RnDSuiteGridHeaderDTO With {.Cells = New List(Of RnDSuiteGridHeaderCellDTO)}
      }
      Dim lIndex As Integer = 0

      For Each lColumn As String In aHeaderItems.Columns
        lHeader.Columns.Cells.Add(New RnDSuiteGridHeaderCellDTO With {
          .CellRows = New List(Of String) From {lColumn},
          .DataObject = String.Format("Cells.Cell{0}", lIndex),
          .Editable = False,
          .Hidden = NullableBool.False,
          .Style = "color: #000000;"
        })
        lIndex += 1
      Next

      lIndex = 0
      Return lHeader
    End Function

    ''' <summary>
    ''' The header row's PlateHeaderCF names the custom function that produces the row and column
    ''' labels.
    ''' </summary>
    Friend Function GetPlateTypeDetailsHeader(ByVal aPlateTypeId As Decimal, ByVal aPlateTypeVersion As Decimal) As IPlateHeader
      Dim lPlateHeaderCustomFunction As String = GetHeader(aPlateTypeId, aPlateTypeVersion).PlateHeaderCF

      Return TryExecutePlateHeaderCustomFunction(aPlateTypeId, aPlateTypeVersion, lPlateHeaderCustomFunction)
    End Function

#End Region

#Region " Create "

    ''' <summary>
    ''' Builds an unsaved plate type template with default status, life cycle, grid size and initial
    ''' access rights. Only the ID sequence is used; nothing is written to the context.
    ''' </summary>
    Friend Function CreatePlateType() As PlateTypeFullDTO Implements RnD.BusinessLayer.Interfaces.PlateType.IPlateType.CreatePlateType

      Dim lNewPlateType As New PlateTypeFullDTO
      Dim lPlt As New RndvPlt

      ' The object definitions, the Initial transition and the active life cycle must exist; if
      ' any is missing, the code below fails with a null reference.
      Dim lObjectDefinition As RndvObjects = (From lDef In Session.Context.RndvObjects
                                              Where lDef.OBJECT = ObjectType.PlateType
                                              Select lDef).FirstOrDefault
      Dim lDefaultLifeCycleObject As RndvObjects = (From lDefaultLifeCycle In Session.Context.RndvObjects
                                                    Where lDefaultLifeCycle.OBJECT = ObjectType.PlateTypeLifeCycle).FirstOrDefault
      ' The starting status is the target of the transition out of Initial in the default life
      ' cycle, and ACTIVE and ALLOW_MODIFY are copied from it.
      Dim lTransition As RndvLcTr = (From lSs In Session.Context.RndvLcTr
                                     Where lSs.LC = lObjectDefinition.DEF_LC AndAlso
                                           lSs.SS_FROM = SystemStatus.Initial
                                     Select lSs).FirstOrDefault
      Dim lStatusFlags As RndvSs = (From lFlags In Session.Context.RndvSs
                                    Where lFlags.SS = lTransition.SS_TO
                                    Select lFlags).FirstOrDefault
      Dim lLifeCycleRecord As RndvLc = (From lLifeCycle In Session.Context.RndvLc
                                        Where lLifeCycle.LC = lObjectDefinition.DEF_LC And
                                              lLifeCycle.ACTIVE = NullableBool.True
                                        Select lLifeCycle).FirstOrDefault

      ' A real ID is taken from the sequence even though the template has not been saved.
      lPlt.PT = SequenceGenerator.GetSequence(Of RndvPlt)

      lPlt.ACTIVE = lStatusFlags.ACTIVE
      lPlt.ALLOW_MODIFY = lStatusFlags.ALLOW_MODIFY
      ' New plate types start as an 8 by 12 grid.
      lPlt.ROW_MAX = 8
      lPlt.COL_MAX = 12
      ' PL_LC stays Nothing when no default plate life cycle object is defined.
      lPlt.PL_LC = If(lDefaultLifeCycleObject Is Nothing, Nothing, lDefaultLifeCycleObject.DEF_LC)
      lPlt.AR = RnD.Common.Enums.AccessRight.Write
      lPlt.LC = lObjectDefinition.DEF_LC
      lPlt.LC_VERSION = lLifeCycleRecord.VERSION
      lPlt.LOG_HS = lObjectDefinition.LOG_HS
      lPlt.SS = lTransition.SS_TO
      lPlt.VERSION = 1
      lPlt.INHERIT_AU = ThreeState.Yes

      CustomMapper.Map(lPlt, lNewPlateType)

      lNewPlateType.LifeCycleDescription = lLifeCycleRecord.NAME

      'set attribute defaults

      Dim lAccessRightsManager As AccessRight.AccessRightsManager = New AccessRight.AccessRightsManager(Session)
      lNewPlateType.Attributes = New List(Of AttributeDTO)
      ' Attributes and well definitions start empty; access rights come from the defaults for the
      ' plate type object.
      lNewPlateType.AccessRights = lAccessRightsManager.GetInitialAccessRights(ObjectType.PlateType)
      lNewPlateType.WellDefinitions = New List(Of PlateTypeWellDTO)
      Return lNewPlateType
    End Function

    ''' <summary>
    ''' Resolves the named plate header custom function, runs it under a stopwatch scope and returns
    ''' its header.
    ''' </summary>
    Private Function TryExecutePlateHeaderCustomFunction(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aPlateHeaderCustomFunction As String) As IPlateHeader
      Dim lPlateHeaderCustomFunction = CustomFunctionResolver.GetCustomFunction(Of IPlateHeaderCustomFunction)(aPlateHeaderCustomFunction)

      ' An unknown function name raises a translated error that includes the name.
      If lPlateHeaderCustomFunction Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aPlateHeaderCustomFunction))

      Dim customFunctionResult As IPlateHeader


      Try
        Using New Utilities.CustomCodeStopwatchScope(Session, lPlateHeaderCustomFunction)
          customFunctionResult = lPlateHeaderCustomFunction.GetPlateTypeHeader(aPlateTypeId, aPlateTypeVersion)
        End Using
      Catch ex As Exception
        ' The original exception is only logged; callers get a translated BusinessException that
        ' names the function and the interface.
        Dim lErrorMessage As String = $"Custom function invocation '{aPlateHeaderCustomFunction}' of type '{GetType(IPlateHeaderCustomFunction).Name}' failed!"
        Log.Error(lErrorMessage, ex)
        Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), aPlateHeaderCustomFunction, GetType(IPlateHeaderCustomFunction).Name))
      End Try

      Return customFunctionResult
    End Function

#End Region

#Region " Update "

    ''' <summary>
    ''' Loads stored attribute headers into info profiles whose attribute lists exist but are empty,
    ''' the same way CreateNewVersion does.
    ''' </summary>
    Private Sub TryPopulateAttributes(ByVal aPlateType As PlateTypeFullDTO)
      If aPlateType IsNot Nothing Then
        For Each ip As PlateTypeInfoProfileFullDTO In aPlateType.InfoProfiles
          If ip.Attributes IsNot Nothing AndAlso Not ip.Attributes.Any Then
            ip.Attributes = PlateTypeInfoProfileAttributes.GetHeaders(ip.PT, ip.Version, ip.IP, ip.IP_Version, ip.Sequence)
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Writes the changed main row. When no row exists for the new ID and version it inserts one
    ''' instead: a plain create when the ID is unchanged, otherwise a copy that takes the old DTO as
    ''' its source.
    ''' </summary>
    Private Sub UpdatePlateTypeRecord(ByVal aPlateTypeDto As PlateTypeFullDTO, ByVal aComparisonResult As ComparisonResult, ByVal aOldPlateType As PlateTypeFullDTO)
      Dim lPlateType As RndvPlt = Session.Context.RndvPlt.FindFast(Session.Context, aPlateTypeDto.ID, aPlateTypeDto.ObjectVersion)

      If lPlateType Is Nothing Then
        ' Clearing the old access rights makes the caller's later AccessRights.Update add every
        ' access right to the inserted row.
        aOldPlateType.AccessRights = New List(Of AccessRightDTO)()
        If aPlateTypeDto.ID = aOldPlateType.ID Then
          InsertPlateType(aPlateTypeDto)
        Else
          InsertPlateType(aPlateTypeDto, Nothing, aOldPlateType)
        End If
        Return
      End If

      ' The stored row is mapped to a DTO, SetObjectDifferenceOnly is applied to it with the
      ' comparison result, and the result is mapped back onto the tracked entity.
      Dim lOldState As New PlateTypeFullDTO()
      CustomMapper.Map(lPlateType, lOldState)

      aComparisonResult.SetObjectDifferenceOnly(lOldState)

      CustomMapper.Map(lOldState, lPlateType)

      ' These values are normalized on every save: INHERIT_AU No becomes Yes, and a Null
      ' ALLOW_ANY_IP becomes False. InsertPlateType applies the same rules.
      lPlateType.INHERIT_AU = If(lPlateType.INHERIT_AU = ThreeState.No, ThreeState.Yes, lPlateType.INHERIT_AU)
      lPlateType.ALLOW_ANY_IP = If(lPlateType.ALLOW_ANY_IP = NullableBool.Null, NullableBool.False, lPlateType.ALLOW_ANY_IP)

      lPlateType.WHAT = What.UPDATE.ToString

      Session.Context.Entry(lPlateType).CurrentValues.SetValues(lPlateType)

    End Sub

    ''' <summary>
    ''' Adds a new plate type row in Active status. aBaseEntityVersion marks it as a new version of
    ''' that version, and aOldPlateTypeDto marks it as a copy of that plate type.
    ''' </summary>
    Private Sub InsertPlateType(ByVal aNewPlateTypeDto As PlateTypeFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional ByVal aOldPlateTypeDto As PlateTypeFullDTO = Nothing)

      Dim newPlateType As New RndvPlt

      BusinessLayer.EF.Common.CustomMapper.Map(aNewPlateTypeDto, newPlateType)

      ' Single requires exactly one Active status row and throws otherwise.
      Dim lStatus As RndvSs = (From lSs In Session.Context.RndvSs
                               Where lSs.SS = SystemStatus.Active
                               Select lSs).Single

      ' Status flags come from the Active system status, not from the DTO, so an inserted row is
      ' always active with Active's modify flag.
      newPlateType.ALLOW_MODIFY = lStatus.ALLOW_MODIFY
      newPlateType.ACTIVE = lStatus.ACTIVE

      newPlateType.INHERIT_AU = If(newPlateType.INHERIT_AU = ThreeState.No, ThreeState.Yes, newPlateType.INHERIT_AU)
      newPlateType.ALLOW_ANY_IP = If(newPlateType.ALLOW_ANY_IP = NullableBool.Null, NullableBool.False, newPlateType.ALLOW_ANY_IP)

      newPlateType.SS = SystemStatus.Active
      ' Missing PL_LC and PL_LC_VERSION values get fixed defaults.
      newPlateType.PL_LC = If(newPlateType.PL_LC Is Nothing, 1000006, newPlateType.PL_LC)
      newPlateType.PL_LC_VERSION = If(newPlateType.PL_LC_VERSION Is Nothing, 1, newPlateType.PL_LC_VERSION)
      ' A layout version of 0 is stored as -1, the value this class uses elsewhere for "resolve
      ' the active version".
      newPlateType.WELL_ASSIGNMENT_LY_VERSION = If(newPlateType.WELL_ASSIGNMENT_LY_VERSION = 0, -1, newPlateType.WELL_ASSIGNMENT_LY_VERSION)
      newPlateType.WELL_DATA_ENTRY_LY_VERSION = If(newPlateType.WELL_DATA_ENTRY_LY_VERSION = 0, -1, newPlateType.WELL_DATA_ENTRY_LY_VERSION)
      newPlateType.WELL_VALIDATION_LY_VERSION = If(newPlateType.WELL_VALIDATION_LY_VERSION = 0, -1, newPlateType.WELL_VALIDATION_LY_VERSION)

      ' When a base version is given, the audit text records it as a new version of that version.
      If aBaseEntityVersion.HasValue Then
        Dim lAttrValued As New Dictionary(Of String, Object) From {
            {WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion}
            }
        newPlateType.SetAuditWhatDescription(What.NewVersion.GetDescription, Session, Nothing, lAttrValued)
      End If

      ' Without a source DTO the row is audited as a create; with one it is audited as a copy of
      ' the source.
      If aOldPlateTypeDto Is Nothing Then
        newPlateType.WHAT = What.CREATE.GetDescription
      Else
        newPlateType.WHAT = What.COPY.GetDescription
        Dim lOldPlateType As New RndvPlt
        BusinessLayer.EF.Common.CustomMapper.Map(aOldPlateTypeDto, lOldPlateType)
        ' The copy takes the source's stored well definitions; the caller's later
        ' WellDefinitions.Update receives this replaced list.
        If aOldPlateTypeDto.ID <> 0 Then
          aNewPlateTypeDto.WellDefinitions = WellDefinitions.GetFullRelations(aOldPlateTypeDto.ID, aOldPlateTypeDto.ObjectVersion)
        End If
        newPlateType.SetAuditWhatDescription(newPlateType.WHAT, Session, lOldPlateType, Nothing)
      End If


      ' Short descriptions must be unique across plate types, ignoring case. Other versions of the
      ' same PT are excluded. The check runs through a separately created session.
      Using lContext = Factory.SessionFactoryLocator.Factory.Create(Session)
        'Check is the SS duplicates
        If (From lPlt In lContext.Context.RndvPlt
             Where lPlt.SHORT_DESC.ToLower = newPlateType.SHORT_DESC.ToLower AndAlso lPlt.PT <> newPlateType.PT
             Select lPlt).ToList.Any Then
          Throw New BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc")))
        End If
      End Using
      ' The row is only added to the context here; it is written when the session saves.
      Session.Context.RndvPlt.AddFast(Session.Context, newPlateType)

    End Sub

    ''' <summary>
    ''' Sets LastCount to 0 and clears LastScheduled and LastValue on every info profile. A Nothing
    ''' list is skipped.
    ''' </summary>
    Private Sub ResetAFCounters(ByVal aPlateType As PlateTypeFullDTO)
      If aPlateType.InfoProfiles IsNot Nothing Then
        For Each lIP In aPlateType.InfoProfiles
          lIP.LastCount = 0
          lIP.LastScheduled = Nothing
          lIP.LastValue = Nothing
        Next
      End If
    End Sub

    ''' <summary>
    ''' Copies each language row of the parent version to the current version, keeping PT, language,
    ''' short description and description.
    ''' </summary>
    Private Sub AddTranslationsToStandardProperties(ByVal aParentID? As Decimal, ByVal aParentVersion? As Decimal, ByVal aCurrentVersion? As Decimal)
      For Each lTranslation In (From x As RndvPltLang In Session.Context.RndvPltLang
                                Where x.PT = aParentID.Value AndAlso
                                     x.VERSION = aParentVersion.Value)
        Dim lTranslationCopy As New RndvPltLang
        lTranslationCopy.PT = lTranslation.PT
        ' Only the version changes, so the copy belongs to the same plate type as the original.
        lTranslationCopy.VERSION = aCurrentVersion.Value
        lTranslationCopy.LANG_ID = lTranslation.LANG_ID
        lTranslationCopy.SHORT_DESC = lTranslation.SHORT_DESC
        lTranslationCopy.DESCRIPTION = lTranslation.DESCRIPTION
        Session.Context.RndvPltLang.Add(lTranslationCopy)
      Next
    End Sub

#End Region

#End Region

  End Class

End Namespace
