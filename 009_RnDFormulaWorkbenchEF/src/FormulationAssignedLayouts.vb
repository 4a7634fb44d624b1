' Manages the layouts and grid column details assigned to a formulation request. Reading picks,
' for each of three layout types, the layout stored on the request, or else the default from the
' request's formulation type, built from the active layout version. Writing resequences the
' incoming details and compares them against an old set. It then adds, updates or deletes the
' request's layout heads and detail rows through the session context, recording audit entries
' through a helper. Copying reads one request's layouts, points them at another request and runs
' them through the same write path.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.EF.Common
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Enums
Imports RnD.Common.Attributes.Licenses
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces

''' <summary>
''' Layout lists are passed around as FormulationLayoutDTO objects with nested
''' FormulationLayoutDetailDTO columns. Database rows are RndvFmLy (head) and RndvFmLyDetails
''' (columns), keyed by request, layout, layout version and, for details, sequence.
''' </summary>
Public Class FormulationAssignedLayouts
    Inherits FWBBusinessObject
    Implements IFormulationAssignedLayouts

#Region "Private fields"
    ''' <summary>
    ''' Backing fields for the lazily created Layouts and Layout helpers below. Each is created on
    ''' first use with the current session.
    ''' </summary>
    Private mLayouts As Layouts
    Private mLayout As Layout
    ''' <summary>
    ''' Replaced at the start of every AddOrUpdate call. AddLayoutDetail with an operation and
    ''' UpdateLayoutDetail use it, so they must only run after AddOrUpdate has set it for the
    ''' current old/new detail pair.
    ''' </summary>
    Private LayoutAuditHelper As FormulationLayoutWhatHelper

    ''' <summary>
    ''' Assigned once in the constructor from the description of ObjectType.FormulationLayoutDetail.
    ''' </summary>
    Protected Overrides Property ObjectTypeAbbreviation As String

#End Region

#Region "Constructors"

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
        ObjectTypeAbbreviation = ObjectType.FormulationLayoutDetail.GetDescription
    End Sub

#End Region

#Region "Private properties"

    ''' <summary>
    ''' Created on first access so that read paths that never fall back to formulation-type defaults
    ''' don't build it.
    ''' </summary>
    Private ReadOnly Property Layouts As Layouts
        Get
            If mLayouts Is Nothing Then mLayouts = New Layouts(Session)
            Return mLayouts
        End Get
    End Property

    Private ReadOnly Property Layout As Layout
        Get
            If mLayout Is Nothing Then mLayout = New Layout(Session)
            Return mLayout
        End Get
    End Property

#End Region

#Region "IFormulationAssignedLayouts implementation for xLayouts edit page (Grids details)"

    ''' <summary>
    ''' Entry point for saving edited layouts. It normalises detail sequences first so that later
    ''' comparisons and sequence-keyed lookups work on ordered, renumbered columns. Nothing is
    ''' written when the new and old lists compare equal.
    ''' </summary>
    Public Sub UpdateFormulationLayout(ByVal aDestinationRequestId As Decimal, ByVal aSourceRequestId As Decimal?, ByVal aNewLayouts As IEnumerable(Of FormulationLayoutDTO), ByVal aOldLayouts As IEnumerable(Of FormulationLayoutDTO), Optional ByVal aForceSave As Boolean = False) Implements IFormulationAssignedLayouts.UpdateFormulationLayout
        Dim lNewLayouts = If(aNewLayouts IsNot Nothing, aNewLayouts.ToList(), Nothing)
        Dim lOldLayouts = If(aOldLayouts IsNot Nothing, aOldLayouts.ToList(), Nothing)
        ' The sorted list is written back because ResequenceLayout replaces its ByRef argument
        ' with a new ordered list.
        If lNewLayouts IsNot Nothing AndAlso lNewLayouts.Count > 0 Then
            For Each lLayout In lNewLayouts
                With lLayout
                    Dim lFormulationGridLayoutDetails = .FormulationGridLayoutDetails
                    ResequenceLayout(lFormulationGridLayoutDetails, lLayout.LayoutType)
                    .FormulationGridLayoutDetails = lFormulationGridLayoutDetails
                End With
            Next
        End If

        ' Comparing the whole lists lets an unchanged grid skip all database work. Both lists
        ' Nothing yields no differences.
        Dim lQueryResults = CompareObjectsUtils.GetObjectComparer().Compare(lNewLayouts, lOldLayouts)
        If lQueryResults.Differences.Any Then
            ' With an old list supplied, old layouts are matched against new ones. Any that are
            ' not matched are deleted in Save.
            If lOldLayouts IsNot Nothing AndAlso lOldLayouts.Any() Then
                Save(lNewLayouts, lOldLayouts, aDestinationRequestId, aSourceRequestId)
            Else
                ' Force save with no old list inserts every layout and detail directly, with no
                ' diff and no audit entries.
                If aForceSave Then
                    Save(lNewLayouts, aDestinationRequestId)
                Else
                    ' Without an old list, the stored layouts of the source request (or of the
                    ' destination when there is no source) serve as the baseline to diff against.
                    Dim lBase = Me.GetAssignedFormulationLayouts(If(aSourceRequestId.HasValue, aSourceRequestId.Value, aDestinationRequestId))
                    Dim lBaseLayouts = lBase.ToList()
                    Save(lNewLayouts, lBaseLayouts, aDestinationRequestId, aSourceRequestId)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Plain insert path: adds each layout head, then its details under aNewRequestId, then copies
    ''' the layout's translations onto the request. It does not check whether rows already exist.
    ''' </summary>
    Private Sub Save(ByVal aNewFormulationLayoutGrids As IEnumerable(Of FormulationLayoutDTO), ByVal aNewRequestId As Decimal)
        For Each lNewFormulationLayoutGrid In aNewFormulationLayoutGrids
            AddLayout(lNewFormulationLayoutGrid)
            For Each lNewFormulationLayoutGridDetail In lNewFormulationLayoutGrid.FormulationGridLayoutDetails
                AddLayoutDetail(lNewFormulationLayoutGridDetail, aNewRequestId)
            Next
            ' Translations are keyed by the layout head's Request, Layout and LayoutVersion, so
            ' those must be filled in on the DTO.
            AddTranslationsToLayout(lNewFormulationLayoutGrid.Request, lNewFormulationLayoutGrid.Layout, lNewFormulationLayoutGrid.LayoutVersion)
        Next
    End Sub

    ''' <summary>
    ''' Returns at most one layout per type, in the order input, output, dietary laws. A
    ''' request-level layout takes priority over the formulation-type default. The result is an
    ''' empty list, not Nothing, when neither level has layouts.
    ''' </summary>
    Public Function GetAssignedFormulationLayouts(ByVal aRequestId As Decimal) As IEnumerable(Of FormulationLayoutDTO) Implements IFormulationAssignedLayouts.GetAssignedFormulationLayouts
        Dim lFormulationAssignedLayouts As New List(Of FormulationLayoutDTO)
        Dim lRequest = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

        'get layouts from RQ/Formulation level
        Dim lRequestFormulationLayouts = lRequest.RndvFmLy.Select(CustomMapper.RndvFmLy_FullDtoCompiled).ToList

        'get layouts from RT level
        Dim lFormulationTpLayouts As List(Of AssignedFormulationTypeLayoutDTO)
        ' The formulation type is looked up by the request's RT and RT_VERSION. When none is
        ' found, only request-level layouts can be returned.
        Dim lFormulationType = Session.Context.RndvRt.FindFast(Session.Context, lRequest.RT, lRequest.RT_VERSION)
        lFormulationTpLayouts = Nothing
        If lFormulationType IsNot Nothing Then
            lFormulationTpLayouts = lFormulationType.RndvFtLy.Select(CustomMapper.RndvFtLy_FullDtoCompiled).ToList()
        End If
        ' The three builders run only if at least one level has layouts, so an empty result skips
        ' all detail queries.
        If (lRequestFormulationLayouts IsNot Nothing AndAlso lRequestFormulationLayouts.Any() OrElse _
                (lFormulationTpLayouts IsNot Nothing AndAlso lFormulationTpLayouts.Any())) Then
            BuildFormulationLayoutList(aRequestId, LayoutType.FormulationInput, lRequestFormulationLayouts, lFormulationTpLayouts, lFormulationAssignedLayouts)
            BuildFormulationLayoutList(aRequestId, LayoutType.FormulationOutput, lRequestFormulationLayouts, lFormulationTpLayouts, lFormulationAssignedLayouts)
            BuildFormulationLayoutList(aRequestId, LayoutType.FormulationDietaryLaws, lRequestFormulationLayouts, lFormulationTpLayouts, lFormulationAssignedLayouts)
        End If
        ' Each call to BuildFormulationLayoutList appends at most one entry to this list.
        Return lFormulationAssignedLayouts.AsEnumerable
    End Function

    ''' <summary>
    ''' Loads the source request's layouts, retargets their heads to the destination and saves them
    ''' through UpdateFormulationLayout with no old list. The force flag then picks plain insert or
    ''' a diff against the source's stored layouts. The retargeted list is returned, and it is empty
    ''' when the source has none.
    ''' </summary>
    Public Function CopyFormulationAssignedLayouts(aSourceRequestId As Decimal, ByVal aDestinationRequestId As Decimal, Optional ByVal aForceSave As Boolean = False) As IEnumerable(Of FormulationLayoutDTO) Implements IFormulationAssignedLayouts.CopyFormulationAssignedLayouts

        Dim lRet As IEnumerable(Of FormulationLayoutDTO)
        Dim lSourceFormulationAssignedLayouts = GetAssignedFormulationLayouts(aSourceRequestId)
        ' GetAssignedFormulationLayouts always returns a list, so this Nothing check only guards
        ' the conversion.
        Dim lSourceFormulationAssignedLayoutsList = If(lSourceFormulationAssignedLayouts Is Nothing, Nothing, lSourceFormulationAssignedLayouts.ToList)
        If lSourceFormulationAssignedLayoutsList IsNot Nothing AndAlso lSourceFormulationAssignedLayoutsList.Any Then
            ' Only the head's Request changes here. Detail DTOs keep their source Request, and the
            ' save path writes details under the destination id passed as the parent.
            For Each lSourceFormulationLayoutItem In lSourceFormulationAssignedLayoutsList
                If lSourceFormulationLayoutItem IsNot Nothing Then UpdateFormulationAssignedLayoutsRequestId(lSourceFormulationLayoutItem, aDestinationRequestId)
            Next
            ' Passing the source id makes Save match baseline layouts by the source request, whose
            ' Request values the loaded baseline still carries.
            UpdateFormulationLayout(aDestinationRequestId, aSourceRequestId, lSourceFormulationAssignedLayoutsList, Nothing, aForceSave)
        End If
        lRet = lSourceFormulationAssignedLayoutsList
        Return lRet
    End Function

#End Region

#Region "Private methods for IFormulationAssignedLayouts xLayouts edit page (Grid details) implementation"

    ''' <summary>
    ''' Appends the layout for one type to aResultList. It uses the request-level layout, with
    ''' details loaded from the database, when one of that type exists. Otherwise it builds one from
    ''' the active version of the formulation-type default. If neither exists, nothing is added.
    ''' </summary>
    Private Sub BuildFormulationLayoutList(ByVal aRequestId As Decimal, ByVal aLayoutType As LayoutType, ByVal aFormulationLayouts As List(Of FormulationLayoutDTO), ByVal aDefaultAssignedFormulationLayouts As List(Of AssignedFormulationTypeLayoutDTO), ByRef aResultList As List(Of FormulationLayoutDTO))
        ' FirstOrDefault means only the first request-level layout of a given type is used if
        ' several exist.
        Dim lFwbLayout = aFormulationLayouts?.FirstOrDefault(Function(x) x.LayoutType = aLayoutType)
        Dim lAssignedLayout As AssignedFormulationTypeLayoutDTO = Nothing
        If lFwbLayout IsNot Nothing Then
            'add request Layout to list
            lFwbLayout.FormulationGridLayoutDetails = Session.Context.RndvFmLyDetails.Where(Function(lLy) lLy.RQ = aRequestId AndAlso lLy.LY = lFwbLayout.Layout AndAlso lLy.LY_VERSION = lFwbLayout.LayoutVersion).OrderBy(Function(x) x.SEQ).Select(CustomMapper.RndvFmLyDetails_FullDtoCompiled).ToList()
            For Each lLayoutDetail In lFwbLayout.FormulationGridLayoutDetails
                ' Any column whose type contains one of these quantity names is marked protected.
                ' For example, a type of "TrueRescaledQuantity" also contains "RescaledQuantity"
                ' and is protected here, so it skips the description lookup in the Else branch.
                If InStr(lLayoutDetail.ColumnType, "RescaledQuantity") <> 0 OrElse InStr(lLayoutDetail.ColumnType, "RelativeQuantity") <> 0 OrElse InStr(lLayoutDetail.ColumnType, "RolledupQuantity") <> 0 Then
                    lLayoutDetail.ColumnProtected = NullableBool.True
                Else
                    If lLayoutDetail.ColumnType.Contains($"{LayoutColumnType.TrueRescaledQuantity.GetDescription}@") OrElse
                            lLayoutDetail.ColumnType.Contains($"{LayoutColumnType.RescaledRelativeQuantity.GetDescription}@") Then

                        ' The calculation point id is the text after the first "@" in ColumnID,
                        ' parsed with the invariant culture. For example, "col@12" gives 12, and a
                        ' non-numeric suffix makes Convert throw.
                        Dim lCalculationPointId = Convert.ToDecimal(lLayoutDetail.ColumnID.Substring(lLayoutDetail.ColumnID.IndexOf("@") + 1), Globalization.CultureInfo.InvariantCulture)
                        ' The short description comes from the request's calculation point with
                        ' that id, or stays Nothing when the request has no such point.
                        lLayoutDetail.ShortDescription = Session.Context.RndvFmCPs.FirstOrDefault(Function(x) x.RQ = aRequestId AndAlso x.PR = lCalculationPointId)?.SHORT_DESCRIPTION
                    End If
                End If

            Next
            ' Default calculation formulas are loaded from the layout definition by layout and
            ' version, independent of the request.
            lFwbLayout.DefaultCalculationFormulas = Session.Context.RndvLyDetailsCPs.Where(Function(aLy) aLy.LY = lFwbLayout.Layout AndAlso aLy.LY_VERSION = lFwbLayout.LayoutVersion).Select(CustomMapper.RndvLyDetailsCPs_FullDtoCompiled).ToList()
        Else
            lAssignedLayout = aDefaultAssignedFormulationLayouts?.FirstOrDefault(Function(x) x.LayoutType = aLayoutType)
        End If

        ' Formulation-type default path: the default points at a layout id, and the version
        ' actually used is whatever GetActiveLayout returns now.
        If lAssignedLayout IsNot Nothing Then
            'add new request Layout to list
            Dim lActiveLayout = Layout.GetActiveLayout(lAssignedLayout.LY)
            ' Assumes the active layout has an ID and version, because both .Value calls throw on
            ' Nothing.
            Dim lNewFmLayout = Layouts.GetFull(lActiveLayout.ID.Value, lActiveLayout.ObjectVersion.Value)
            For Each lLayoutDetail In lNewFmLayout.LayoutDetails
                ' For dietary law layouts, description columns become read-only.
                If InStr(lLayoutDetail.ColumnType, "Description") <> 0 AndAlso aLayoutType = LayoutType.FormulationDietaryLaws Then
                    lLayoutDetail.ColumnProtected = NullableBool.True
                End If
            Next
            ' The DTO gets aRequestId, but nothing is written to the database here. Only a later
            ' save persists it.
            lFwbLayout = BuildFormulationLayout(aRequestId, lNewFmLayout)
            lFwbLayout.Request = aRequestId
        End If
        If lFwbLayout IsNot Nothing Then aResultList.Add(lFwbLayout)
    End Sub
    ''' <summary>
    ''' Maps a full layout definition into a request-level layout DTO. Details and default formulas
    ''' are filled only when the layout has details; otherwise FormulationGridLayoutDetails stays
    ''' Nothing.
    ''' </summary>
    Private Function BuildFormulationLayout(ByVal aRequestId As Decimal, ByVal aLayout As LayoutFullDTO) As FormulationLayoutDTO
        Dim lRet As New FormulationLayoutDTO()
        lRet.Request = aRequestId
        lRet.Layout = aLayout.ID.Value
        lRet.LayoutVersion = aLayout.ObjectVersion.Value
        lRet.LayoutType = aLayout.LayoutType
        'add details on layout
        If aLayout.LayoutDetails IsNot Nothing AndAlso aLayout.LayoutDetails.Count > 0 Then
            Dim lNewFormulationLayoutDetails As New List(Of FormulationLayoutDetailDTO)
            lRet.FormulationGridLayoutDetails = New List(Of FormulationLayoutDetailDTO)
            For Each lLayoutDetail In aLayout.LayoutDetails
                Dim lFwbGridLayoutDetail = New FormulationLayoutDetailDTO
                lFwbGridLayoutDetail = CustomMapper.Map(lLayoutDetail, lFwbGridLayoutDetail)
                ' Local searches only entities the context is already tracking, without a query.
                ' The display title is replaced only when a matching tracked row exists; otherwise
                ' the mapped value stays.
                Dim lRequestGridLayoutDetailHeader = Session.Context.RndvLyDetails.Local.FirstOrDefault(Function(aLy) aLy.LY = lLayoutDetail.Layout AndAlso aLy.VERSION = lLayoutDetail.LayoutVersion AndAlso aLy.SEQ = lLayoutDetail.Sequence)
                If lRequestGridLayoutDetailHeader IsNot Nothing Then lFwbGridLayoutDetail.DisplayTitle = lRequestGridLayoutDetailHeader.DISP_TITLE_MAIN
                lFwbGridLayoutDetail.Request = aRequestId
                lFwbGridLayoutDetail.LogHistory = DefaultLogHs
                lNewFormulationLayoutDetails.Add(lFwbGridLayoutDetail)
            Next
            lRet.FormulationGridLayoutDetails = lNewFormulationLayoutDetails
            ' Formulas are loaded only inside this If, so a layout with no details also gets no
            ' default formulas.
            lRet.DefaultCalculationFormulas = Session.Context.RndvLyDetailsCPs.Where(Function(aLy) aLy.LY = aLayout.ID.Value AndAlso aLy.LY_VERSION = aLayout.ObjectVersion.Value).Select(CustomMapper.RndvLyDetailsCPs_FullDto).ToList()
        End If
        Return lRet
    End Function
    ''' <summary>
    ''' Diff save: matches each new layout to an old one, writes only the ones that changed, and
    ''' then deletes the request layout heads for old layouts left unmatched. The old list is
    ''' changed in place: matched entries are removed from it.
    ''' </summary>
    Private Sub Save(ByVal aNewFormulationLayoutGrid As List(Of FormulationLayoutDTO), ByVal aOldFormulationLayoutGrid As List(Of FormulationLayoutDTO), ByVal aNewRequestId As Decimal, ByVal aOldRequestId As Nullable(Of Decimal))
        Dim lCompareObjectsUtils = CompareObjectsUtils.GetObjectComparer()

        For Each lNewFormulationLayoutGrid In aNewFormulationLayoutGrid
            Dim lOldFormulationLayoutGrid As FormulationLayoutDTO
            ' With a source request id, old layouts are matched by that id, as in a copy.
            ' Otherwise they are matched by the new layout's own Request. Layout, version and type
            ' must match too.
            lOldFormulationLayoutGrid = If(aOldRequestId.HasValue,
                        aOldFormulationLayoutGrid.FirstOrDefault(Function(lLayout) lLayout.Request = aOldRequestId.Value AndAlso lLayout.Layout = lNewFormulationLayoutGrid.Layout AndAlso lLayout.LayoutVersion = lNewFormulationLayoutGrid.LayoutVersion AndAlso lLayout.LayoutType = lNewFormulationLayoutGrid.LayoutType),
                        aOldFormulationLayoutGrid.FirstOrDefault(Function(lLayout) lLayout.Request = lNewFormulationLayoutGrid.Request AndAlso lLayout.Layout = lNewFormulationLayoutGrid.Layout AndAlso lLayout.LayoutVersion = lNewFormulationLayoutGrid.LayoutVersion AndAlso lLayout.LayoutType = lNewFormulationLayoutGrid.LayoutType))

            ' Removing the match here is what keeps the final loop from deleting layouts that
            ' still exist in the new list.
            If lOldFormulationLayoutGrid IsNot Nothing Then
                'remove from old list
                aOldFormulationLayoutGrid.Remove(lOldFormulationLayoutGrid)
            End If

            ' An unmatched new layout is compared with Nothing, which counts as a difference and
            ' so leads to inserts.
            Dim lQueryResults = lCompareObjectsUtils.Compare(lNewFormulationLayoutGrid, lOldFormulationLayoutGrid)
            If lQueryResults.Differences.Any Then
                'add/update layout head
                Dim lFormulationLayout = Session.Context.RndvFmLy.FindFast(Session.Context, lNewFormulationLayoutGrid.Request, lNewFormulationLayoutGrid.Layout, lNewFormulationLayoutGrid.LayoutVersion)
                ' The head row is added only when the request does not already have this layout
                ' version, so updates never duplicate it.
                If lFormulationLayout Is Nothing Then AddLayout(lNewFormulationLayoutGrid)

                If lNewFormulationLayoutGrid.FormulationGridLayoutDetails.Count() > 0 Then
                    ' Details of a new layout with no old match are diffed against an empty list,
                    ' so each one is handled as an add.
                    AddOrUpdate(lNewFormulationLayoutGrid.FormulationGridLayoutDetails.ToList(), If(lOldFormulationLayoutGrid IsNot Nothing, lOldFormulationLayoutGrid.FormulationGridLayoutDetails.ToList(), New List(Of FormulationLayoutDetailDTO)()), aNewRequestId)
                End If
            End If
        Next

        ' Whatever is still in the old list had no new counterpart, so its head row is removed for
        ' the request it was loaded from.
        For Each lLayout In aOldFormulationLayoutGrid
            Dim lFormulationLayout = Session.Context.RndvFmLy.FindFast(Session.Context, lLayout.Request, lLayout.Layout, lLayout.LayoutVersion)
            If lFormulationLayout IsNot Nothing Then Session.Context.RndvFmLy.Remove(lFormulationLayout)
        Next
    End Sub

    ''' <summary>
    ''' Saves one layout's details under aParentId, which must have a value. Details are matched to
    ''' old ones by sequence, and column-type lookups decide which audit operation applies.
    ''' Afterwards, stored rows beyond the highest new sequence are deleted. The new list must not
    ''' be empty, because First is called on it.
    ''' </summary>
    Private Sub AddOrUpdate(ByVal aNewLayoutDetails As List(Of FormulationLayoutDetailDTO), ByVal aOldLayoutDetails As List(Of FormulationLayoutDetailDTO), ByVal aParentId As Nullable(Of Decimal))
        ' A fresh audit helper per layout holds this old/new pair for the HasDifferences and
        ' SetWhatIfRequired calls below.
        LayoutAuditHelper = New FormulationLayoutWhatHelper(Session, aOldLayoutDetails, aNewLayoutDetails)

        For Each lLayoutDetail In aNewLayoutDetails
            Dim lSequence = lLayoutDetail.Sequence
            ' Old detail at the same sequence, and old detail with the same column type. The first
            ' decides update versus move; the second is what a new position is compared against.
            Dim lOldGridLayoutDetail = (From lLayout In aOldLayoutDetails Where lLayout.Request = lLayoutDetail.Request AndAlso lLayout.Layout = lLayoutDetail.Layout AndAlso lLayout.LayoutVersion = lLayoutDetail.LayoutVersion AndAlso lLayout.Sequence = lSequence).FirstOrDefault()
            Dim lItemFromOldList = aOldLayoutDetails.FirstOrDefault(Function(lLayout) lLayout.Request = lLayoutDetail.Request AndAlso lLayout.Layout = lLayoutDetail.Layout AndAlso lLayout.LayoutVersion = lLayoutDetail.LayoutVersion AndAlso lLayout.ColumnType = lLayoutDetail.ColumnType)
            ' The stored row is found by the parent request id, not the DTO's Request. This
            ' decides insert versus update in AddOrUpdateLayoutDetail.
            Dim lItemFromDb = Session.Context.RndvFmLyDetails.FindFast(Session.Context, aParentId.Value, lLayoutDetail.Layout, lLayoutDetail.LayoutVersion, lSequence)

            If lOldGridLayoutDetail IsNot Nothing Then
                ' Same column at the same position is a plain update.
                If lOldGridLayoutDetail.ColumnType = lLayoutDetail.ColumnType Then
                    AddOrUpdateLayoutDetail(lLayoutDetail, lOldGridLayoutDetail, lItemFromDb, aParentId, WhatOperation.Update)
                Else
                    ' Example: old A at 1, B at 2; new B at 1, A at 2. For B at 1, old has B and
                    ' new has A, so the result is MoveAndUpdate. If new were C at 1 and A were
                    ' dropped, neither lookup matches, so the result is None.
                    Dim lOldGridLayoutDetailByColumnType = aOldLayoutDetails.FirstOrDefault(Function(lLayout) lLayout.ColumnType = lLayoutDetail.ColumnType)
                    Dim lNewGridLayoutDetailByColumnType = aNewLayoutDetails.FirstOrDefault(Function(lLayout) lLayout.ColumnType = lOldGridLayoutDetail.ColumnType)
                    If (lOldGridLayoutDetailByColumnType IsNot Nothing AndAlso lNewGridLayoutDetailByColumnType IsNot Nothing) Then
                        AddOrUpdateLayoutDetail(lLayoutDetail, lOldGridLayoutDetail, lItemFromDb, aParentId, WhatOperation.MoveAndUpdate)
                    ElseIf (lOldGridLayoutDetailByColumnType IsNot Nothing AndAlso lNewGridLayoutDetailByColumnType Is Nothing) Then
                        AddOrUpdateLayoutDetail(lLayoutDetail, lOldGridLayoutDetail, lItemFromDb, aParentId, WhatOperation.Moved)
                    ElseIf (lOldGridLayoutDetailByColumnType Is Nothing AndAlso lNewGridLayoutDetailByColumnType IsNot Nothing) Then
                        AddOrUpdateLayoutDetail(lLayoutDetail, lOldGridLayoutDetail, lItemFromDb, aParentId, WhatOperation.Add)
                    ElseIf lOldGridLayoutDetailByColumnType Is Nothing AndAlso lNewGridLayoutDetailByColumnType Is Nothing Then
                        AddOrUpdateLayoutDetail(lLayoutDetail, lOldGridLayoutDetail, lItemFromDb, aParentId, WhatOperation.None)
                    End If
                End If
            Else
                'Add new Layout Detail
                Dim lItem = aOldLayoutDetails.FirstOrDefault(Function(lLayout) lLayout.ColumnType = lLayoutDetail.ColumnType)
                ' No old column at this sequence: a column type already present elsewhere in the
                ' old list counts as moved, otherwise it is a new column.
                If lItem IsNot Nothing Then
                    AddOrUpdateLayoutDetail(lLayoutDetail, lItemFromOldList, lItemFromDb, aParentId, WhatOperation.MoveAndUpdate)
                Else
                    AddOrUpdateLayoutDetail(lLayoutDetail, lItemFromOldList, lItemFromDb, aParentId, WhatOperation.Add)
                End If

            End If
        Next

        ' Example: new sequences 1 to 3 and stored sequences 1 to 5 mean rows 4 and 5 are deleted.
        Dim lMaxSequence As Decimal? = aNewLayoutDetails.Max(Function(x) x.Sequence)
        Dim lLayoutId As Decimal = aNewLayoutDetails.First().Layout
        Dim lLayoutVersion As Decimal = aNewLayoutDetails.First().LayoutVersion
        ' Only stored rows above the new maximum are removed. Rows at or below it were inserted or
        ' overwritten by the loop above.
        Dim lLayoutDetails = (From lDbItem In Session.Context.RndvFmLyDetails Where lDbItem.RQ = aParentId AndAlso lDbItem.LY = lLayoutId AndAlso lDbItem.LY_VERSION = lLayoutVersion AndAlso lDbItem.SEQ > lMaxSequence Select lDbItem).ToList()
        For Each lLayoutDetail In lLayoutDetails
            ' A delete audit entry is written only when the column type is gone from the new list.
            ' A column that merely moved to a lower sequence is removed with no delete entry.
            If aNewLayoutDetails.FirstOrDefault(Function(x) x.ColumnType = lLayoutDetail.COL_TP) Is Nothing Then
                Dim lOldLayoutDetail = (From lLayout In aOldLayoutDetails Where lLayout.Request = lLayoutDetail.RQ AndAlso lLayout.Layout = lLayoutDetail.LY AndAlso lLayout.LayoutVersion = lLayoutDetail.LY_VERSION AndAlso lLayout.Sequence = lLayoutDetail.SEQ).FirstOrDefault()
                LayoutAuditHelper.SetWhatIfRequired(lLayoutDetail, lOldLayoutDetail, WhatOperation.Delete, Nothing)
            End If
            Session.Context.RndvFmLyDetails.Remove(lLayoutDetail)
        Next
    End Sub

    ''' <summary>
    ''' Inserts when the request has no stored row at this sequence, otherwise updates the stored
    ''' row. Either way, the audit operation is passed through.
    ''' </summary>
    Private Sub AddOrUpdateLayoutDetail(ByVal aNewLayoutDetail As FormulationLayoutDetailDTO, ByVal aOldLayoutDetail As FormulationLayoutDetailDTO, ByVal aItemFromDb As RndvFmLyDetails, ByVal aParentId As Nullable(Of Decimal), ByVal aWhatOperation As WhatOperation)
        If aItemFromDb Is Nothing Then
            AddLayoutDetail(aNewLayoutDetail, aParentId, aWhatOperation, aOldLayoutDetail)
        Else
            UpdateLayoutDetail(aNewLayoutDetail, aOldLayoutDetail, aItemFromDb, aWhatOperation)
        End If
    End Sub

    Private Sub AddLayout(ByVal aNewLayout As FormulationLayoutDTO)
        Dim lRndvFmLy = New RndvFmLy()
        lRndvFmLy = CustomMapper.Map(aNewLayout, lRndvFmLy)
        Session.Context.RndvFmLy.AddFast(Session.Context, lRndvFmLy)
    End Sub

    ''' <summary>
    ''' Insert used by the plain save path. It writes no LOG_HS and no audit entry, unlike the
    ''' overload below.
    ''' </summary>
    Private Sub AddLayoutDetail(ByVal aLayoutDetail As FormulationLayoutDetailDTO, ByVal aParentId As Nullable(Of Decimal))
        Dim lFmLyDetailItem = New RndvFmLyDetails
        lFmLyDetailItem = CustomMapper.Map(aLayoutDetail, lFmLyDetailItem)
        lFmLyDetailItem.RQ = aParentId.Value
        lFmLyDetailItem.RndvRq = Session.Context.RndvRq.FindFast(Session.Context, aParentId.Value)
        Session.Context.RndvFmLyDetails.AddFast(Session.Context, lFmLyDetailItem)
    End Sub

    ''' <summary>
    ''' Insert used by the diff path. The row is attached to the request given by aParentId, and the
    ''' audit entry depends on the operation.
    ''' </summary>
    Private Sub AddLayoutDetail(ByVal aLayoutDetail As FormulationLayoutDetailDTO, ByVal aParentId As Nullable(Of Decimal), ByVal aWhatOperation As WhatOperation, Optional ByVal aAdditionalLayoutDetail As FormulationLayoutDetailDTO = Nothing)
        Dim lFmLyDetailItem = New RndvFmLyDetails
        lFmLyDetailItem = CustomMapper.Map(aLayoutDetail, lFmLyDetailItem)
        lFmLyDetailItem.RQ = aParentId.Value
        lFmLyDetailItem.RndvRq = Session.Context.RndvRq.FindFast(Session.Context, aParentId.Value)
        ' New rows start from the default log history value instead of anything carried on the
        ' DTO.
        lFmLyDetailItem.LOG_HS = DefaultLogHs
        ' For Update, an audit entry is written only if the helper finds the new and old details
        ' differ. Every other operation is always passed to the helper.
        If aWhatOperation = WhatOperation.Update Then
            If LayoutAuditHelper.HasDifferences(aLayoutDetail, aAdditionalLayoutDetail) Then
                LayoutAuditHelper.SetWhatIfRequired(lFmLyDetailItem, aLayoutDetail, aWhatOperation, aAdditionalLayoutDetail)
            End If
        Else
            LayoutAuditHelper.SetWhatIfRequired(lFmLyDetailItem, aLayoutDetail, aWhatOperation, aAdditionalLayoutDetail)
        End If
        Session.Context.RndvFmLyDetails.AddFast(Session.Context, lFmLyDetailItem)
    End Sub

    ''' <summary>
    ''' Copies the layout's per-language column titles onto the request, adding only the language
    ''' and sequence pairs the request lacks. Existing request translations are left as they are.
    ''' Layout id and version must have values.
    ''' </summary>
    Private Sub AddTranslationsToLayout(ByVal aRqId As Decimal, ByVal aLyId As Decimal?, ByVal aLyVersion As Decimal?)
        For Each lLayoutDetailTranslation In Session.Context.RndvLyDetailsLang.Where(Function(x) x.LY = aLyId.Value AndAlso x.VERSION = aLyVersion.Value)
            Dim lFmLayoutDetailTranslation = Session.Context.RndvFmLyDetailsLang.Where(Function(x) x.RQ = aRqId AndAlso x.LY = aLyId.Value AndAlso x.LY_VERSION = aLyVersion.Value AndAlso x.LANG_ID = lLayoutDetailTranslation.LANG_ID AndAlso x.SEQ = lLayoutDetailTranslation.SEQ).FirstOrDefault()
            ' The check keeps repeated saves of the same layout from adding duplicate translation
            ' rows.
            If lFmLayoutDetailTranslation Is Nothing Then
                Dim lItem = New RndvFmLyDetailsLang With {.RQ = aRqId,
                                                        .LY = aLyId.Value,
                                                        .LY_VERSION = aLyVersion.Value,
                                                        .SEQ = lLayoutDetailTranslation.SEQ,
                                                        .LANG_ID = lLayoutDetailTranslation.LANG_ID,
                                                        .DISP_TITLE = lLayoutDetailTranslation.DISP_TITLE}
                Session.Context.RndvFmLyDetailsLang.AddFast(Session.Context, lItem)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Overwrites the stored row with the new DTO values only when the detail-level comparison
    ''' finds differences, and audits that change.
    ''' </summary>
    Private Sub UpdateLayoutDetail(ByVal aNewFormulationLayoutDetail As FormulationLayoutDetailDTO, ByVal aOldFormulationLayoutDetail As FormulationLayoutDetailDTO, ByVal aItemFromDb As RndvFmLyDetails, ByVal aWhatOperation As WhatOperation)
        Dim lCompareObjectsUtils = CompareObjectsUtils.GetObjectComparer(GetType(FormulationLayoutDetailDTO))
        Dim lQueryResults = lCompareObjectsUtils.Compare(aNewFormulationLayoutDetail, aOldFormulationLayoutDetail)
        If lQueryResults.Differences.Any Then
            ' The existing log history is kept across the mapping so the update does not overwrite
            ' the row's LOG_HS.
            Dim lHsTemp = aItemFromDb.LOG_HS
            CustomMapper.Map(aNewFormulationLayoutDetail, aItemFromDb)
            aItemFromDb.LOG_HS = lHsTemp
            LayoutAuditHelper.SetWhatIfRequired(aItemFromDb, aNewFormulationLayoutDetail, aWhatOperation, aOldFormulationLayoutDetail)
        End If
    End Sub

    ''' <summary>
    ''' Orders details by Sequence and hands the list to SequenceCalculator to check and renumber.
    ''' The ByRef parameter returns the new ordered list to the caller. Nothing is left as Nothing.
    ''' </summary>
    Private Sub ResequenceLayout(ByRef aFormulationLayoutDetails As IEnumerable(Of FormulationLayoutDetailDTO), aLayoutType As LayoutType)
        If aFormulationLayoutDetails Is Nothing Then Exit Sub
        ' Materialising with ToList gives the calculator a concrete list to update, instead of a
        ' deferred query that would re-sort on each enumeration.
        aFormulationLayoutDetails = aFormulationLayoutDetails.OrderBy(Function(x) x.Sequence).ToList()
        SequenceCalculator.VerifyAndUpdateSequences(aFormulationLayoutDetails, False)
    End Sub

    ''' <summary>
    ''' Changes only the layout head's Request. Its detail DTOs keep their existing Request values.
    ''' </summary>
    Private Sub UpdateFormulationAssignedLayoutsRequestId(ByRef aSourceFormulationAssignedLayouts As FormulationLayoutDTO, ByVal aNewRequestId As Decimal)
        aSourceFormulationAssignedLayouts.Request = aNewRequestId
    End Sub

#End Region

End Class
