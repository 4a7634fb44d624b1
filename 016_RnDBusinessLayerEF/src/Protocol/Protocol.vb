' Reads protocols from the session's entity context, assembles them into full DTOs with their
' relation lists, builds new unsaved protocols and new versions, and writes edits back. Each
' relation kind has its own helper object, created on first use against this object's session and
' reused afterwards. GetFull takes the header row from GetHeader and fills every relation list
' from the helpers; GetProtocolRows and CreateNewVersion both start from that result. Saving goes
' through UpdateProtocol, which compares the new and old DTOs, writes the protocol row through
' UpdateProtocolRecord or InsertProtocol, and then gives each relation helper its new and old
' list.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Protocol
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Protocol
    Partial Public Class Protocol
        Inherits Base.BusinessObject
        Implements IProtocol

        ''' <summary>
        ''' Friend, so only code in this assembly creates it; the session handed to the base is the
        ''' one every lazily built relation helper below is constructed with.
        ''' </summary>
        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        '#Region " PRIVATE PROPERTIES "

        Private mProtocolAttributes As ProtocolAttributes
        ''' <summary>
        ''' Each helper property here uses the same pattern: the backing field is filled on first
        ''' read and returned afterwards, so every call on one Protocol uses a single helper
        ''' instance per relation kind.
        ''' </summary>
        Private ReadOnly Property Attributes As ProtocolAttributes
            Get
                If mProtocolAttributes Is Nothing Then mProtocolAttributes = New ProtocolAttributes(Session)
                Return mProtocolAttributes
            End Get
        End Property

        Private mProtocolInfoProfiles As ProtocolInfoProfiles
        Private ReadOnly Property InfoProfiles As ProtocolInfoProfiles
            Get
                If mProtocolInfoProfiles Is Nothing Then mProtocolInfoProfiles = New ProtocolInfoProfiles(Me.Session)
                Return mProtocolInfoProfiles
            End Get
        End Property

        Private mProtocolTimePoints As ProtocolTimePoints
        Private ReadOnly Property TimePoints As ProtocolTimePoints
            Get
                If mProtocolTimePoints Is Nothing Then mProtocolTimePoints = New ProtocolTimePoints(Session)
                Return mProtocolTimePoints
            End Get
        End Property

        Private mProtocolConditionSets As ProtocolConditionSets
        Private ReadOnly Property ConditionSets As ProtocolConditionSets
            Get
                If mProtocolConditionSets Is Nothing Then mProtocolConditionSets = New ProtocolConditionSets(Me.Session)
                Return mProtocolConditionSets
            End Get
        End Property

        Private mProtocolConditionSetsCondition As ProtocolConditionSetCondition
        Private ReadOnly Property ConditionSetsCondition As ProtocolConditionSetCondition
            Get
                If mProtocolConditionSetsCondition Is Nothing Then mProtocolConditionSetsCondition = New ProtocolConditionSetCondition(Me.Session)
                Return mProtocolConditionSetsCondition
            End Get
        End Property

        Private mProtocolCellInfoProfiles As ProtocolCellInfoProfiles
        Private ReadOnly Property ProtocolCellInfoProfiles() As ProtocolCellInfoProfiles
            Get
                If mProtocolCellInfoProfiles Is Nothing Then mProtocolCellInfoProfiles = New ProtocolCellInfoProfiles(Me.Session)
                Return mProtocolCellInfoProfiles
            End Get
        End Property

        Private mProtocolCellParameterProfiles As ProtocolCellParameterProfiles
        Private ReadOnly Property ProtocolCellParameterProfiles As ProtocolCellParameterProfiles
            Get
                If mProtocolCellParameterProfiles Is Nothing Then mProtocolCellParameterProfiles = New ProtocolCellParameterProfiles(Me.Session)
                Return mProtocolCellParameterProfiles
            End Get
        End Property

        Private mProtocolCellSampleTypes As ProtocolCellSampleTypes
        Private ReadOnly Property ProtocolCellSampleTypes() As ProtocolCellSampleTypes
            Get
                If mProtocolCellSampleTypes Is Nothing Then mProtocolCellSampleTypes = New ProtocolCellSampleTypes(Me.Session)
                Return mProtocolCellSampleTypes
            End Get
        End Property

        Private mProtocolAccesRights As ProtocolAccessRights
        Private ReadOnly Property AccessRights() As ProtocolAccessRights
            Get
                If mProtocolAccesRights Is Nothing Then mProtocolAccesRights = New ProtocolAccessRights(Me.Session)
                Return mProtocolAccesRights
            End Get
        End Property

        '#End Region

        '#Region " PUBLIC METHODS "

        Friend Function GetMatrixHeader(aId As Decimal?, aVersion As Decimal?) As DataTable Implements IProtocol.GetMatrixHeader
            ' The result has one column, and the header labels are its rows: first one row per
            ' distinct condition short description, then one row per time point.
            Dim lDataTable As DataTable = New DataTable()

            Dim lProtocolConditionSetConditions = ConditionSetsCondition.GetFullRelations(aId, aVersion)

            ' Time points are sorted by ProtocolColumn so their rows follow the protocol's column
            ' order; condition rows keep the order GetFullRelations returns them in.
            Dim lProtocolTimePointList = TimePoints.GetFullRelations(aId, aVersion).AsQueryable().OrderBy(Function(x) x.ProtocolColumn)

            lDataTable.Columns.Add("TimePointId")

            Dim lConditionList = New List(Of RndvCn)

            For Each lRelation In lProtocolConditionSetConditions
                ' Each relation is resolved to its RndvCn definition to read SHORT_DESC.
                Dim lCondition = Me.Session.Context.RndvCn.FindFast(Me.Session.Context, lRelation.Condition)

                ' Duplicates are dropped by short description, not by condition id: relations
                ' whose conditions have SHORT_DESC "pH", "Temp", "pH" add only the rows "pH" and
                ' "Temp".
                If Not (lConditionList.Where(Function(x) x.SHORT_DESC = lCondition.SHORT_DESC).Any()) Then
                    lDataTable.Rows.Add(lCondition.SHORT_DESC)

                    lConditionList.Add(lCondition)
                End If
            Next

            For Each lTimePoint In lProtocolTimePointList
                ' A time point 7 with unit "h" gives the row label "TimePointId7:h".
                lDataTable.Rows.Add(String.Format("TimePointId{0}:{1}", lTimePoint.TimePoint, lTimePoint.TimePointUnit))
            Next

            Return lDataTable
        End Function

        Friend Function GetProtocolRows(aId As Decimal?, aVersion As Decimal?) As DataTable Implements IProtocol.GetMatrix
            ' Builds one row per protocol row index that has a condition set; time point and
            ' condition columns are added the first time they are met, so rows created earlier
            ' hold DBNull in columns added later.
            Dim lDataTable As DataTable = New DataTable()

            Dim lRelationsFullDTO = GetFull(aId, aVersion)

            lDataTable.Columns.Add("ConditionSet")
            lDataTable.Columns.Add("ConditionSetShortDescription")

            lDataTable.Columns.Add("ProtocolRow")

            lDataTable.Columns.Add("Condition")
            lDataTable.Columns.Add("ConditionShortDescription")

            ' These maxima bound the row and column loops; First() throws on an empty
            ' ConditionSetConditions or TimePoints list, and .Value throws when the top entry's
            ' index is Nothing.
            Dim lMaximumProtocolRow = lRelationsFullDTO.ConditionSetConditions.OrderByDescending(Function(x) x.ProtocolRow).First().ProtocolRow

            Dim lMaximumProtocolColumn = lRelationsFullDTO.TimePoints.OrderByDescending(Function(x) x.ProtocolColumn).First().ProtocolColumn

            ' Row indexes run from 0 to the highest condition row and are skipped when no
            ' condition set sits there; condition sets at rows 0 and 2 with a maximum of 2 give
            ' two table rows, and a condition set whose row is above every condition's row is not
            ' reached.
            For lCounterRow As Decimal = 0 To lMaximumProtocolRow.Value
                ' Only the first condition set found for a row index is used.
                Dim lConditionSet = lRelationsFullDTO.ConditionSets.FirstOrDefault(Function(x) x.ProtocolRow.Value = lCounterRow)

                If lConditionSet Is Nothing Then Continue For

                Dim lDataRow = lDataTable.NewRow()

                lDataRow("ConditionSet") = lConditionSet.ConditionSet

                lDataRow("ConditionSetShortDescription") = lConditionSet.Description

                lDataRow("ProtocolRow") = lCounterRow

                Dim lConditions = lRelationsFullDTO.ConditionSetConditions.Where(Function(x) x.ProtocolRow.Value = lCounterRow)

                ' Column indexes run from 0 to the highest time point column; an index without a
                ' time point adds no count cell, but the condition cells below are still written.
                For lCounterColumn As Decimal = 0 To lMaximumProtocolColumn.Value
                    Dim lTimePoint = lRelationsFullDTO.TimePoints.FirstOrDefault(Function(x) x.ProtocolColumn.Value = lCounterColumn)

                    If lTimePoint IsNot Nothing Then
                        ' Counts the sample types stored at exactly this row and column.
                        Dim lSampleTypes = lRelationsFullDTO.CellSampleTypes.Where(Function(x) x.ProtocolRow.Value = lCounterRow).Where(Function(y) y.ProtocolColumn.Value = lCounterColumn).ToList()

                        ' DataColumnCollection.Item returns Nothing for an unknown name, so each
                        ' time point column is created only once; two sample types at row 0 under
                        ' time point 7 with unit "d" put "2" in column "A7d".
                        If (lDataTable.Columns.Item(String.Format("A{0}{1}", lTimePoint.TimePoint, lTimePoint.TimePointUnit))) Is Nothing Then
                            lDataTable.Columns.Add(String.Format("A{0}{1}", lTimePoint.TimePoint, lTimePoint.TimePointUnit), GetType(String))
                        End If
                        lDataRow(String.Format("A{0}{1}", lTimePoint.TimePoint, lTimePoint.TimePointUnit)) = String.Format("{0}", lSampleTypes.Count)
                    End If

                    ' This loop runs on every pass of the column loop, and each pass stores the
                    ' same condition values into the row.
                    For Each lCondition In lConditions
                        Dim lConditionDef = Me.Session.Context.RndvCn.FindFast(Me.Session.Context, lCondition.Condition)
                        ' Condition columns share the "A" prefix with time point columns, so a
                        ' short description equal to a time point plus unit text ends up in the
                        ' same column.
                        If lDataTable.Columns.Item(String.Format("A{0}", lConditionDef.SHORT_DESC)) Is Nothing Then
                            lDataTable.Columns.Add(String.Format("A{0}", lConditionDef.SHORT_DESC), GetType(String))
                        End If
                        lDataRow(String.Format("A{0}", lConditionDef.SHORT_DESC)) = String.Format("{0}", lCondition.Value)
                    Next
                Next

                lDataTable.Rows.Add(lDataRow)
            Next

            Return lDataTable
        End Function

        Friend Function CreateProtocol() As ProtocolFullDTO Implements IProtocol.CreateProtocol
            ' The result is an unsaved DTO; nothing is added to the context here.
            Dim lProtocol As ProtocolFullDTO = New ProtocolFullDTO()

            Dim lProtocolDef As New RndvPt

            ' The defaults come from a chain of lookups: the Protocol entry in RndvObjects gives
            ' DEF_LC and LOG_HS, the RndvLcTr row for that DEF_LC with SS_FROM 1000002D gives
            ' SS_TO, and the RndvSs row for SS_TO gives ACTIVE and ALLOW_MODIFY.
            Dim lDbProtocolDef As RndvObjects = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.Protocol).Select(Function(lDef) lDef).FirstOrDefault()

            ' Each lookup uses FirstOrDefault and the following lines dereference its result, so a
            ' missing row ends in a NullReferenceException, not a translated message.
            Dim lProtocolSS As RndvLcTr = Session.Context.RndvLcTr.Where(Function(lSs) ((lSs.LC = lDbProtocolDef.DEF_LC) AndAlso (lSs.SS_FROM = 1000002D))).Select(Function(lSs) lSs).FirstOrDefault()
            Dim lDbProtocolStatusses As RndvSs = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lProtocolSS.SS_TO).Select(Function(lFlags) lFlags).FirstOrDefault()
            ' Only an RndvLc row with ACTIVE Yes for that DEF_LC is taken; it supplies LC_VERSION
            ' here and the LifeCycleDescription below.
            Dim lProtocolLc As RndvLc = Session.Context.RndvLc.Where(Function(lLifeCycle) ((lLifeCycle.LC = lDbProtocolDef.DEF_LC) And (lLifeCycle.ACTIVE = NullableBool.Yes))).Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault()


            ' The key is drawn from the sequence generator already now, so the returned DTO
            ' carries it before anything is stored; VERSION always starts at 1.
            lProtocolDef.PT = SequenceGenerator.GetSequence(Of RndvPt)()
            lProtocolDef.ACTIVE = lDbProtocolStatusses.ACTIVE
            lProtocolDef.ALLOW_MODIFY = lDbProtocolStatusses.ALLOW_MODIFY
            lProtocolDef.AR = Global.RnD.Common.Enums.AccessRight.Write
            lProtocolDef.LC = lDbProtocolDef.DEF_LC
            lProtocolDef.LC_VERSION = lProtocolLc.VERSION
            lProtocolDef.LOG_HS = lDbProtocolDef.LOG_HS
            lProtocolDef.VERSION = 1
            lProtocolDef.SS = lProtocolSS.SS_TO
            lProtocolDef.INHERIT_AU = ThreeState.Yes

            'Copy resulting entity to DTO
            CustomMapper.Map(lProtocolDef, lProtocol)

            ' Set after the mapping because the name comes from the RndvLc row, not from the
            ' RndvPt entity that was mapped.
            lProtocol.LifeCycleDescription = lProtocolLc.NAME

            Dim lAccessRightsManager = New AccessRight.AccessRightsManager(Session)

            lProtocol.Attributes = New List(Of AttributeDTO)
            ' A new protocol starts with no attributes and with the initial access rights the
            ' AccessRightsManager gives for ObjectType.Protocol.
            lProtocol.AccessRights = lAccessRightsManager.GetInitialAccessRights(ObjectType.Protocol)

            Return lProtocol

        End Function

        Public Function GetFull(aProtocol As Decimal?, aProtocolVersion As Decimal?) As ProtocolFullDTO Implements IProtocol.GetFull
            ' GetHeader returns an unfilled DTO rather than Nothing when no row matches.
            Dim lProtocolHeaderDTO = GetHeader(aProtocol, aProtocolVersion)

            Dim lProtocolDTO As New ProtocolFullDTO
            lProtocolDTO = AutoMapper.Mapper.Map(Of ProtocolHeaderDTO, ProtocolFullDTO)(lProtocolHeaderDTO)


            If Not (lProtocolDTO Is Nothing) Then
                ' Every relation list below is loaded with the mapped DTO's ID and ObjectVersion,
                ' so each helper returns the rows of exactly this version.
                lProtocolDTO.Attributes = New List(Of AttributeDTO)
                lProtocolDTO.CellSampleTypes = New List(Of ProtocolCellSampleTypeFullDTO)

                lProtocolDTO.CellInfoProfiles = New List(Of ProtocolCellInfoProfileDTO)
                lProtocolDTO.CellParameterProfiles = New List(Of ProtocolCellParameterProfileDTO)

                lProtocolDTO.ConditionSets = New List(Of ProtocolConditionSetDTO)
                lProtocolDTO.AccessRights = New List(Of AccessRightDTO)

                lProtocolDTO.Attributes = Me.Attributes.GetHeaders(lProtocolDTO.ID, lProtocolDTO.ObjectVersion)
                lProtocolDTO.AccessRights = Me.AccessRights.GetHeaders(lProtocolDTO.ID, lProtocolDTO.ObjectVersion)

                lProtocolDTO.InfoProfiles = Me.InfoProfiles.GetFullRelations(lProtocolDTO.ID, lProtocolDTO.ObjectVersion)
                lProtocolDTO.TimePoints = Me.TimePoints.GetFullRelations(lProtocolDTO.ID, lProtocolDTO.ObjectVersion)
                lProtocolDTO.ConditionSets = Me.ConditionSets.GetFullRelations(lProtocolDTO.ID, lProtocolDTO.ObjectVersion)
                lProtocolDTO.ConditionSetConditions = Me.ConditionSetsCondition.GetFullRelations(lProtocolDTO.ID, lProtocolDTO.ObjectVersion)

                lProtocolDTO.CellInfoProfiles = Me.ProtocolCellInfoProfiles.GetFullRelations(lProtocolDTO.ID, lProtocolDTO.ObjectVersion)
                lProtocolDTO.CellParameterProfiles = Me.ProtocolCellParameterProfiles.GetFullRelations(lProtocolDTO.ID, lProtocolDTO.ObjectVersion)
                lProtocolDTO.CellSampleTypes = Me.ProtocolCellSampleTypes.GetFullRelations(lProtocolDTO.ID, lProtocolDTO.ObjectVersion)
            End If

            Return lProtocolDTO

        End Function

        Public Function GetHeader(aProtocol As Decimal?, aProtocolVersion As Decimal?) As ProtocolHeaderDTO Implements IProtocol.GetHeader
            Dim lProtocolHeaderDTO As ProtocolHeaderDTO = New ProtocolHeaderDTO()

            Try
                ' Both the protocol id and the version must match; on no match the caller still
                ' gets the new, unfilled DTO.
                Dim lProtocolDef As RndvPt = Session.Context.RndvPt.Where(Function(PT) ((PT.PT = aProtocol) AndAlso (PT.VERSION = aProtocolVersion))).Select(Function(PT) PT).FirstOrDefault()

                If Not lProtocolDef Is Nothing Then
                    CustomMapper.Map(lProtocolDef, lProtocolHeaderDTO)
                End If

            Catch ex As InvalidOperationException
                ' An InvalidOperationException from the query is rethrown as
                ' InconsistencyException with the translated "PrimaryKeyChanged" text and the
                ' original kept as the inner exception.
                Throw New Exceptions.InconsistencyException(GetTranslatedException("PrimaryKeyChanged"), ex)
            End Try

            Return lProtocolHeaderDTO

        End Function

        Friend Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As ProtocolFullDTO Implements IProtocol.CreateNewVersion
            'Copy: get object header
            Dim lProtocol = GetFull(aId, aVersion)
            lProtocol.EffectiveFrom = Nothing

            If lProtocol Is Nothing Then Throw New Exception(String.Format(GetTranslatedException("GetProtocolFailed")))

            ' The source version is kept so InsertProtocol can record it as the base version;
            ' copying version 1 while versions 1 and 3 are stored gives ObjectVersion 4 with base
            ' version 1.
            Dim lOldBaseVersion = lProtocol.ObjectVersion
            ' The copy takes the protocol's next version: the highest stored version plus one.
            lProtocol.ObjectVersion = Session.Context.RndvPt.Where(Function(x) x.PT = aId.Value).Select(Function(x) x.VERSION).Max() + 1

            ' A next version below 2 is refused with the translated "ParameterProfileMaxVersion"
            ' message.
            Dim lDiff = lProtocol.ObjectVersion < 2

            If lDiff Then
                Throw New Exception(String.Format(GetTranslatedException("ParameterProfileMaxVersion")))
            End If


            ' The info profile counters are cleared on the copy before it is stored, so the new
            ' version starts without LastCount, LastScheduled or LastValue.
            ResetAFCounters(lProtocol)

            'Insert protocol
            InsertProtocol(lProtocol, lOldBaseVersion)

            'Reinsert protocol relations
            InfoProfiles.Update(lProtocol.InfoProfiles.ToList(), New List(Of ProtocolInfoProfileDTO), lProtocol.ID, lProtocol.ObjectVersion)
            ' Like the info profile call above, each relation helper receives the copied list as
            ' new and an empty list as old, so every relation of the source version is written
            ' again under the new ObjectVersion.
            TimePoints.Update(lProtocol.TimePoints.ToList(), New List(Of ProtocolTimePointDTO), lProtocol.ID, lProtocol.ObjectVersion)
            ConditionSets.Update(lProtocol.ConditionSets.ToList(), New List(Of ProtocolConditionSetDTO), lProtocol.ID, lProtocol.ObjectVersion)
            ConditionSetsCondition.Update(lProtocol.ConditionSetConditions.ToList(), New List(Of ProtocolConditionSetConditionDTO), lProtocol.ID, lProtocol.ObjectVersion)

            Me.ProtocolCellInfoProfiles.Update(lProtocol.CellInfoProfiles.ToList(), New List(Of ProtocolCellInfoProfileDTO), lProtocol.ID, lProtocol.ObjectVersion)
            Me.ProtocolCellParameterProfiles.Update(lProtocol.CellParameterProfiles.ToList(), New List(Of ProtocolCellParameterProfileDTO), lProtocol.ID, lProtocol.ObjectVersion)
            Me.ProtocolCellSampleTypes.Update(lProtocol.CellSampleTypes.ToList(), New List(Of ProtocolCellSampleTypeFullDTO), lProtocol.ID, lProtocol.ObjectVersion)

            ' Access rights are copied the same way.
            AccessRights.Update(lProtocol.AccessRights, New List(Of AccessRightDTO), lProtocol.ID, lProtocol.ObjectVersion)
            Return lProtocol
        End Function

        Friend Function GetEditableVersion(aId As Decimal?) As ProtocolFullDTO Implements IProtocol.GetEditableVersion
            ' Looks for a version of this protocol that is modifiable and not active;
            ' SingleOrDefault throws when more than one version matches, and the method returns
            ' Nothing when none does.
            Dim lProtocolInEdit = Session.Context.RndvPt.SingleOrDefault(Function(x) x.PT = aId.Value _
                                                                         AndAlso (x.ALLOW_MODIFY = AllowModify.Yes) AndAlso x.ACTIVE = NullableBool.False)

            Dim lProtocolInEditDTO As ProtocolFullDTO = Nothing
            If Not lProtocolInEdit Is Nothing Then
                lProtocolInEditDTO = New ProtocolFullDTO
                ' Only the header fields are mapped; the relation lists of the returned DTO are
                ' not loaded.
                CustomMapper.Map(lProtocolInEdit, lProtocolInEditDTO)
            End If

            Return lProtocolInEditDTO
        End Function

        Friend Sub UpdateProtocol(aNewProtocol As ProtocolFullDTO, aOldProtocol As ProtocolFullDTO) Implements IProtocol.UpdateProtocol
            ' Set only for a protocol that has never been stored; it makes each relation helper
            ' receive an empty old list, so every new relation is treated as added.
            Dim lSameProtocol As Boolean = False
            Dim lDifferences As ComparisonResult

            'Get object comparer for the protocol dto object.
            Dim lCompareObjects As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ProtocolFullDTO))

            'Set 'primary key' for new versions and update.
            If aNewProtocol.ObjectVersion.Value = 1 AndAlso aNewProtocol.ID.Value = 0 Then
                ' Version 1 with ID 0 marks a protocol not yet stored; it gets its key here,
                ' before the comparison, so the row and all relations are written under that key.
                aNewProtocol.ID = SequenceGenerator.GetSequence(Of RndvPt)()
                ResetAFCounters(aNewProtocol)
                lSameProtocol = True
            End If

            'Compare new and old
            lDifferences = lCompareObjects.Compare(aNewProtocol, aOldProtocol)

            'If differences then update Protocol record
            If lDifferences.Differences.Any() Then
                ' The protocol row is written only when the comparer reports differences, so an
                ' edit that changes only relations leaves the row untouched.
                UpdateProtocolRecord(aNewProtocol, lDifferences, aOldProtocol)
            End If

            'Update relations
            InfoProfiles.Update((If(aNewProtocol.InfoProfiles Is Nothing, New List(Of ProtocolInfoProfileDTO), aNewProtocol.InfoProfiles.ToList())), If(aOldProtocol.InfoProfiles Is Nothing OrElse lSameProtocol, New List(Of ProtocolInfoProfileDTO), aOldProtocol.InfoProfiles.ToList()), aNewProtocol.ID, aNewProtocol.ObjectVersion)
            ' As for info profiles above, a Nothing list on either side is replaced by an empty
            ' list before each helper's Update, and the new protocol's ID and ObjectVersion are
            ' passed as the owner.
            TimePoints.Update((If(aNewProtocol.TimePoints Is Nothing, New List(Of ProtocolTimePointDTO), aNewProtocol.TimePoints.ToList())), If(aOldProtocol.TimePoints Is Nothing OrElse lSameProtocol, New List(Of ProtocolTimePointDTO), aOldProtocol.TimePoints.ToList()), aNewProtocol.ID, aNewProtocol.ObjectVersion)
            ConditionSets.Update((If(aNewProtocol.ConditionSets Is Nothing, New List(Of ProtocolConditionSetDTO), aNewProtocol.ConditionSets.ToList())), If(aOldProtocol.ConditionSets Is Nothing OrElse lSameProtocol, New List(Of ProtocolConditionSetDTO), aOldProtocol.ConditionSets.ToList()), aNewProtocol.ID, aNewProtocol.ObjectVersion)
            ConditionSetsCondition.Update((If(aNewProtocol.ConditionSetConditions Is Nothing, New List(Of ProtocolConditionSetConditionDTO), aNewProtocol.ConditionSetConditions.ToList())), If(aOldProtocol.ConditionSetConditions Is Nothing OrElse lSameProtocol, New List(Of ProtocolConditionSetConditionDTO), aOldProtocol.ConditionSetConditions.ToList()), aNewProtocol.ID, aNewProtocol.ObjectVersion)
            Me.ProtocolCellInfoProfiles.Update((If(aNewProtocol.CellInfoProfiles Is Nothing, New List(Of ProtocolCellInfoProfileDTO), aNewProtocol.CellInfoProfiles.ToList())), If(aOldProtocol.CellInfoProfiles Is Nothing OrElse lSameProtocol, New List(Of ProtocolCellInfoProfileDTO), aOldProtocol.CellInfoProfiles.ToList()), aNewProtocol.ID, aNewProtocol.ObjectVersion)
            Me.ProtocolCellParameterProfiles.Update((If(aNewProtocol.CellParameterProfiles Is Nothing, New List(Of ProtocolCellParameterProfileDTO), aNewProtocol.CellParameterProfiles.ToList())), If(aOldProtocol.CellParameterProfiles Is Nothing OrElse lSameProtocol, New List(Of ProtocolCellParameterProfileDTO), aOldProtocol.CellParameterProfiles.ToList()), aNewProtocol.ID, aNewProtocol.ObjectVersion)
            Me.ProtocolCellSampleTypes.Update((If(aNewProtocol.CellSampleTypes Is Nothing, New List(Of ProtocolCellSampleTypeFullDTO), aNewProtocol.CellSampleTypes.ToList())), If(aOldProtocol.CellSampleTypes Is Nothing OrElse lSameProtocol, New List(Of ProtocolCellSampleTypeFullDTO), aOldProtocol.CellSampleTypes.ToList()), aNewProtocol.ID, aNewProtocol.ObjectVersion)

            ' Unlike the other relations, access rights are passed without ToList, so the helper
            ' receives the DTOs' own list objects.
            AccessRights.Update((If(aNewProtocol.AccessRights Is Nothing, New List(Of AccessRightDTO), aNewProtocol.AccessRights)), If(aOldProtocol.AccessRights Is Nothing OrElse lSameProtocol, New List(Of AccessRightDTO), aOldProtocol.AccessRights), aNewProtocol.ID, aNewProtocol.ObjectVersion)
        End Sub

        '#End Region

        '#Region " PRIVATE METHODS "

        Private Sub ResetAFCounters(aProtocol As ProtocolFullDTO)

            ' A Nothing InfoProfiles is allowed; the entries are changed in place on the DTO the
            ' caller holds.
            If aProtocol.InfoProfiles IsNot Nothing Then
                For Each lAf In aProtocol.InfoProfiles
                    lAf.LastCount = 0
                    lAf.LastScheduled = Nothing
                    lAf.LastValue = Nothing
                Next lAf
            End If
        End Sub

        ' This function updates records in the protocol table.
        Private Sub UpdateProtocolRecord(aProtocolDto As ProtocolFullDTO, aComparisonResult As ComparisonResult, aOldProtocol As ProtocolFullDTO)
            'Try to get existing protocol
            Dim lProtocolDef = Me.Session.Context.RndvPt.FindFast(Me.Session.Context, aProtocolDto.ID, aProtocolDto.ObjectVersion)

            'Add if new published version
            If (lProtocolDef Is Nothing) Then
                ' When no row exists for this ID and version the protocol is inserted, and the
                ' caller's old access rights are emptied so the AccessRights.Update that
                ' UpdateProtocol runs next treats all of them as new.
                aOldProtocol.AccessRights = New List(Of AccessRightDTO)
                InsertProtocol(aProtocolDto)
                Exit Sub
            End If

            'Copy resulting object to DTO
            Dim lOldProtocolDto = New ProtocolFullDTO

            ' The stored row is mapped to a DTO, only the properties reported as different are
            ' applied to it, and the result is mapped back onto the tracked entity, so properties
            ' that did not differ keep their stored values.
            CustomMapper.Map(lProtocolDef, lOldProtocolDto)

            'Set different properties only
            SetObjectDifferenceOnly(aComparisonResult, lOldProtocolDto)

            'Transfer properties from DTO object to entity object
            CustomMapper.Map(lOldProtocolDto, lProtocolDef)

            ' Whenever FREQ_TP is CountBased, FREQ_UNIT is overwritten with "sd", as on insert,
            ' whatever the DTO carried.
            lProtocolDef.FREQ_UNIT = If(lProtocolDef.FREQ_TP = FrequencyType.CountBased, "sd", lProtocolDef.FREQ_UNIT)

            ' Marks the row's WHAT as a modification.
            lProtocolDef.WHAT = What.ModifyObject.ToString()

            'Persist changes
            Me.Session.Context.Entry(lProtocolDef).CurrentValues.SetValues(lProtocolDef)

        End Sub

        ''' <summary>
        ''' Builds a new RndvPt from the DTO, overrides the status fields and fills defaults, checks
        ''' the short description against other protocols, and only then adds the entity to this
        ''' session's context.
        ''' </summary>
        Private Sub InsertProtocol(aProtocolDto As ProtocolFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing)
            Dim lProtocolDef As New RndvPt

            'Copy DTO to entity
            CustomMapper.Map(aProtocolDto, lProtocolDef)

            'Get the DB data to set the correct values for SS and ALLOW_MODIFY elements. SS: 1000003 In Preparation
            Dim lProtocolSS As RndvSs = Session.Context.RndvSs.Where(Function(lSs) lSs.SS = 1000003D).Select(Function(lSs) lSs).Single()
            ' ALLOW_MODIFY and ACTIVE are copied from the RndvSs row 1000003D; Single() throws
            ' when that row is missing or appears more than once.
            lProtocolDef.ALLOW_MODIFY = lProtocolSS.ALLOW_MODIFY
            lProtocolDef.ACTIVE = lProtocolSS.ACTIVE

            'Set SS in preparation
            lProtocolDef.INVERT_FREQ = If(lProtocolDef.INVERT_FREQ = NullableBool.Undefined, NullableBool.False, lProtocolDef.INVERT_FREQ)
            ' INVERT_FREQ Undefined is stored as False; any other value is kept.
            lProtocolDef.SS = 1000003D

            ' Nothing in SD_LC or SD_LC_VERSION is replaced by 1000006D and 1D; values that are
            ' already set are kept.
            lProtocolDef.SD_LC = If(lProtocolDef.SD_LC, 1000006D)
            lProtocolDef.SD_LC_VERSION = If(lProtocolDef.SD_LC_VERSION, 1D)
            ' On insert a CountBased frequency type forces FREQ_UNIT to "sd".
            lProtocolDef.FREQ_UNIT = If(lProtocolDef.FREQ_TP = FrequencyType.CountBased, "sd", lProtocolDef.FREQ_UNIT)

            ' Every insert is marked with WHAT InsertObject.
            lProtocolDef.WHAT = What.InsertObject.ToString()

            ' Only callers passing a base version, as CreateNewVersion does, add the audit
            ' description InsertNewObjectVersion with the base version as extra data; other
            ' inserts keep only WHAT.
            If aBaseEntityVersion.HasValue Then
                Dim lProtocolDefExtra = New Dictionary(Of String, Object)
                lProtocolDefExtra.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription(), aBaseEntityVersion)
                lProtocolDef.SetAuditWhatDescription(What.InsertNewObjectVersion.GetDescription(), Session, Nothing, lProtocolDefExtra)
            End If

            ' The duplicate check runs in a session created from the factory for this session and
            ' is disposed right after.
            Using lSession = SessionFactoryLocator.Factory.Create(Me.Session)

                ' Any row with a different PT and the same SHORT_DESC counts as a duplicate and
                ' raises a BusinessException with "SameObjectShortDesc"; other versions of the
                ' same protocol may share the description.
                Dim lDuplicatMethodAssayShort = lSession.Context.RndvPt.Where(Function(lPt) lPt.SHORT_DESC = lProtocolDef.SHORT_DESC AndAlso lPt.PT <> lProtocolDef.PT).Select(Function(lPt) lPt).Any()

                If lDuplicatMethodAssayShort Then Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
            End Using

            ' The entity is added only after the check passes, so a duplicate leaves this
            ' session's context unchanged.
            Me.Session.Context.RndvPt.AddFast(Me.Session.Context, lProtocolDef)

        End Sub

'#End Region

    End Class


End Namespace
