' Reads, initializes and saves specification type records (RndvStype) together with their
' per-status approver rows (RndvStypeApproval) and translations. GetFull maps a record into a full
' DTO and adds its approvals and translations, while GetEmpty builds an unsaved DTO with ID 0 from
' the default object, life-cycle and status settings. Update takes the edited DTO and the DTO it
' was loaded as, and treats ID 0 as an insert. It then writes only the parts whose comparison
' shows changes: first the record itself, then the approver rows, then the translations. Approver
' rows are matched to stored rows by status and SEQ. Each added or removed row gets a WHAT code
' and a description built by a lazily created HistoryManager.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.SpecificationType
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace SpecificationType
    Partial Public Class SpecificationType
        Inherits BusinessObject
        Implements ISpecificationType

        ''' <summary>
        ''' Backing field for HistoryManagerObject; it stays Nothing until the first approval
        ''' history text is needed.
        ''' </summary>
        Private mHistoryManager As HistoryManager

        'This Constructor
        ' - Call its base Ctor
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Dictionary keys under which the approver's description and its status description are
        ''' passed to HistoryManager.GetWhatDescription when an approver row is added or removed.
        ''' </summary>
        Private Const APPROVAL_IDENTIFIER As String = "IDENTIFIER"
        Private Const APPROVAL_STATUSDESCR As String = "STATUS"

        Public Function GetFull(aSpecTypeId As Decimal) As SpecificationTypeFullDTO Implements ISpecificationType.GetFull
            ' An unknown STYPE yields Nothing here, so the function returns Nothing instead of
            ' throwing.
            Dim lDef As RndvStype = Session.Context.RndvStype.Where(Function(x) x.STYPE = aSpecTypeId).FirstOrDefault
            If lDef IsNot Nothing Then
                Dim lSpecificationType As New SpecificationTypeFullDTO()
                CustomMapper.Map(lDef, lSpecificationType)
                ' FillApprovals reads the DTO's ID, so it must run after Map has filled the DTO
                ' from the entity.
                FillApprovals(lSpecificationType)
                lSpecificationType.Translations = MultiLanguage.GetTranslations(lSpecificationType)
                lSpecificationType.LocalizableProperties = MultiLanguage.GetProperties(lSpecificationType)
                Return lSpecificationType
            Else
                Return Nothing
            End If
        End Function

        Public Function GetHeaders() As IQueryable(Of SpecificationTypeDTO) Implements ISpecificationType.GetHeaders
            ' Header DTOs cover every record and carry no approvals or translations, unlike
            ' GetFull.
            Return Session.Context.RndvStype.Select(CustomMapper.RndvStype_Dto).AsQueryable
        End Function

        Public Function GetEmpty() As SpecificationTypeFullDTO Implements ISpecificationType.GetEmpty
            Dim lSpecificationTypeDto As New SpecificationTypeFullDTO
            Dim lSpecificationTypeDef As New RndvStype
            ' The defaults come from the RndvObjects row for ObjectType.SpecificationType, whose
            ' DEF_LC picks the life cycle and whose LOG_HS sets the history flag. Each following
            ' lookup dereferences the previous result. So this row, a transition of that life
            ' cycle starting at status 1000006D, that status row and an active version of the life
            ' cycle must all exist.
            Dim DefaultObjects = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.SpecificationType).Select(Function(lDef) lDef).FirstOrDefault
            Dim LcTransitions = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = DefaultObjects.DEF_LC AndAlso lSs.SS_FROM = 1000006D).Select(Function(lSs) lSs).FirstOrDefault
            Dim lSystemScheme = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = LcTransitions.SS_FROM).Select(Function(lFlags) lFlags).FirstOrDefault
            Dim lActiveLifeCycle = Session.Context.RndvLc.Where(Function(lLifeCycle) lLifeCycle.LC = DefaultObjects.DEF_LC And lLifeCycle.ACTIVE = EOmnisBool.Yes).Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault

            ' STYPE 0 marks the DTO as unsaved; Update tests the ID for 0 to choose the insert
            ' path.
            lSpecificationTypeDef.STYPE = 0
            lSpecificationTypeDef.ACTIVE = EOmnisBool.No
            ' The status row's ACTIVE and ALLOW_MODIFY replace the No set just before, so the
            ' starting status decides whether the new type is active and editable.
            lSpecificationTypeDef.ACTIVE = lSystemScheme.ACTIVE
            lSpecificationTypeDef.ALLOW_MODIFY = lSystemScheme.ALLOW_MODIFY
            lSpecificationTypeDef.SS = lSystemScheme.SS
            lSpecificationTypeDef.LC = DefaultObjects.DEF_LC
            ' Both the version and the description set on the DTO below come from the active row
            ' of the default life cycle.
            lSpecificationTypeDef.LC_VERSION = lActiveLifeCycle.VERSION
            lSpecificationTypeDef.LOG_HS = DefaultObjects.LOG_HS
            lSpecificationTypeDef.RELEVANT_TO_REG_ROLLUP = EOmnisBool.No

            CustomMapper.Map(lSpecificationTypeDef, lSpecificationTypeDto)
            lSpecificationTypeDto.LifeCycleDescription = lActiveLifeCycle.DESCRIPTION
            Return lSpecificationTypeDto

        End Function

        Public Sub Update(aNewSpecificationType As SpecificationTypeFullDTO, aOldSpecification As SpecificationTypeFullDTO) Implements ISpecificationType.Update
            Dim lIsNew As Boolean = False
            ' One comparer, configured for SpecificationTypeFullDTO, is used both for the whole
            ' DTO and for the translation lists.
            Dim lComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(SpecificationTypeFullDTO))

            ' Add or Modify Specification's record
            If aNewSpecificationType.ID.Value = 0 Then
                ' A new Specification Type record (INSERT)
                aNewSpecificationType.ID = SequenceGenerator.GetSequence(Of RndvStype)()
                lIsNew = True
            Else
                ' For an existing type, the stored row is loaded by the old DTO's ID. If that row
                ' exists and is not active, the whole update is refused with ReadOnlyItem before
                ' anything is written.
                Dim lSpecificationTypeEntity = Session.Context.RndvStype.Where(Function(lStype) lStype.STYPE = aOldSpecification.ID).Select(Function(lStype) lStype).SingleOrDefault
                Dim lnewLOV = New SpecificationTypeDTO()
                CustomMapper.Map(lSpecificationTypeEntity, lnewLOV)
                If lSpecificationTypeEntity IsNot Nothing AndAlso lnewLOV.Active <> EOmnisBool.Yes Then Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
            End If

            '   1.2. Update or Add the Specification fields
            Dim lResCmp = lComparer.Compare(aNewSpecificationType, aOldSpecification)
            ' Only a detected difference reaches the record step; for an existing row,
            ' UpdateSpecificationType applies just these differences.
            If lResCmp.Differences.Any Then
                UpdateOrAddSpecificationTypeRecord(aNewSpecificationType, lResCmp)
            End If

            ' 1.5. Update or Add Specification type's Approval status
            Dim lSpecificationtype = Session.Context.RndvStype.FindFast(Session.Context, aNewSpecificationType.ID)
            ' The entity is fetched by the new ID after the record step, so approval or
            ' translation changes alone can flag it untransferred and stamp LAST_MODIFIED. A new
            ' type always has its approvals written, since it has no stored rows yet.
            If lIsNew OrElse SpecApproverUtils.ApprovalsListChanged(aNewSpecificationType.ApprovalStatuses, aOldSpecification.ApprovalStatuses) Then
                UpdateOrAddSpecificationTypeApprovals(aNewSpecificationType, aOldSpecification.ApprovalStatuses, lIsNew)
                lSpecificationtype.TRANSFERRED = EOmnisBool.No
                lSpecificationtype.LAST_MODIFIED = DateTime.UtcNow
            End If

            ' 1.3. Update or Add Specification type's Translation (gridTranslations)
            Dim lComparisonTranslations = lComparer.Compare(aNewSpecificationType.Translations, aOldSpecification.Translations)
            ' Translations are written for every new type and otherwise only when the translation
            ' lists differ.
            If lComparisonTranslations.Differences.Any OrElse lIsNew Then
                MultiLanguage.UpdateTranslations(aNewSpecificationType)
                lSpecificationtype.TRANSFERRED = EOmnisBool.No
                lSpecificationtype.LAST_MODIFIED = DateTime.UtcNow
            End If
        End Sub

        ''' <summary>
        ''' Insert or update is chosen by whether a row with the DTO's ID is found, not by a 0 ID,
        ''' because Update has already replaced 0 with a sequence value.
        ''' </summary>
        Private Sub UpdateOrAddSpecificationTypeRecord(aNewSpecificationType As SpecificationTypeDTO, aComparisonResult As ComparisonResult)
            Dim lSpecificationTypeEntity = Session.Context.RndvStype.FindFast(Session.Context, aNewSpecificationType.ID)
            If lSpecificationTypeEntity Is Nothing Then
                InsertSpecificationType(aNewSpecificationType)
            Else
                UpdateSpecificationType(lSpecificationTypeEntity, aComparisonResult)
            End If
        End Sub

        Private Sub UpdateOrAddSpecificationTypeApprovals(aNewSpecificationType As SpecificationTypeFullDTO, aOldApproverList As IEnumerable(Of ApprovalStatusInfo), aNewObj As Boolean)
            ' first check for differences in users
            Dim lApproverList = ExtractInfo(aNewSpecificationType.ApprovalStatuses)
            Dim SpecTypeId As Decimal = aNewSpecificationType.ID
            ' The stored rows are read once into a working list, and each matched row is taken out
            ' of it. What remains after the loops are the rows absent from the new approver list.
            Dim lApprovalEntityList = Session.Context.RndvStypeApproval.Where(Function(x) x.STYPE.Equals(SpecTypeId)).ToList
            For Each ApprovalGroup In lApproverList.GroupBy(Function(x) x.Ss)
                ' The next free SEQ for a status is one above its highest stored SEQ, or 1 if it
                ' has none. For example, stored SEQs 1 and 3 give 4, and two added approvers then
                ' get 4 and 5. It is computed from the stored rows, so gaps are not reused.
                Dim lFreeSeq As Decimal = If(lApprovalEntityList.Any(Function(x) x.SS = ApprovalGroup.Key), lApprovalEntityList.Where(Function(x) x.SS = ApprovalGroup.Key).Max(Function(x) x.SEQ) + 1, 1)
                For Each ApproverInfo In ApprovalGroup
                    ' On an existing type, an entry with a SEQ is an edit of the stored row with
                    ' the same status and SEQ. Entries without a SEQ, and every entry of a new
                    ' type, are inserted.
                    If Not aNewObj AndAlso ApproverInfo.Seq.HasValue Then
                        Dim lDbApp = lApprovalEntityList.FirstOrDefault(Function(x) x.SS = ApproverInfo.Ss AndAlso x.SEQ = ApproverInfo.Seq.Value)
                        lApprovalEntityList.Remove(lDbApp)
                        UpdateApproval(lDbApp, ApproverInfo)
                    Else
                        ' add
                        AddApproval(SpecTypeId, ApproverInfo, lFreeSeq)
                        lFreeSeq += 1
                    End If
                Next
            Next

            If lApprovalEntityList.Count > 0 Then
                Dim lOldApproverList = ExtractInfo(aOldApproverList)
                ' Each leftover row is deleted, with WHAT set to a removed-profile or removed-user
                ' code depending on APPROVER_UP. Its history description uses the old DTO's entry
                ' with the same status and SEQ, which First requires to be present there.
                For Each ExistingApproval In lApprovalEntityList
                    Dim lOld = lOldApproverList.First(Function(x) x.Ss = ExistingApproval.SS AndAlso x.Seq.Value = ExistingApproval.SEQ)

                    Dim lOldAppDic As New Dictionary(Of String, Object)
                    lOldAppDic.Add(APPROVAL_IDENTIFIER, lOld.Description)
                    lOldAppDic.Add(APPROVAL_STATUSDESCR, lOld.StatusDescription)

                    ExistingApproval.WHAT = If(ExistingApproval.APPROVER_UP IsNot Nothing, What.SF_07_APPR_RemovedUP, What.SF_06_APPR_RemovedUS).ToString
                    ExistingApproval.WHAT_DESCRIPTION = HistoryManagerObject.GetWhatDescription(ExistingApproval, Nothing, Nothing, lOldAppDic)

                    Session.Context.RndvStypeApproval.RemoveFast(Session.Context, ExistingApproval)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Flattens the approval statuses into one entry per user profile and one per user. Profile
        ''' entries set Up and CountUp, user entries set Us, and each entry carries its status and
        ''' SEQ.
        ''' </summary>
        ''' <summary>
        ''' The type's approval configuration (RndvStypeApproval) as one ApprovalStatusInfo per status, ordered
        ''' by status: its user profiles (APPROVER_UP with COUNT_UP) and users (APPROVER_US), each by SEQ. The
        ''' reverse of ExtractInfo.
        ''' </summary>
        Private Sub FillApprovals(aSpecificationType As SpecificationTypeFullDTO)
            Dim lRows = Session.Context.RndvStypeApproval.Where(Function(x) x.STYPE = aSpecificationType.ID.Value).OrderBy(Function(x) x.SS).ThenBy(Function(x) x.SEQ).ToList()
            ' Statuses without rows do not appear. A user ID with no RndvUs row is dropped by the
            ' Nothing filter, while a profile ID with no RndvUp row still appears with a Nothing
            ' description. Descriptions and user details are fetched by a separate query per row.
            aSpecificationType.ApprovalStatuses = lRows.GroupBy(Function(x) x.SS).Select(Function(aStatus) New ApprovalStatusInfo With {
                .SS = aStatus.Key,
                .SS_Description = Session.Context.RndvSs.Where(Function(x) x.SS = aStatus.Key).Select(Function(x) x.DESCRIPTION).FirstOrDefault(),
                .UserProfiles = aStatus.Where(Function(x) x.APPROVER_UP.HasValue).Select(Function(x) New UserProfileInfo With {
                    .SEQ = x.SEQ, .ID = x.APPROVER_UP.Value, .Number = x.COUNT_UP,
                    .Description = Session.Context.RndvUp.Where(Function(u) u.UP = x.APPROVER_UP.Value).Select(Function(u) u.DESCRIPTION).FirstOrDefault()}).ToList(),
                .Users = aStatus.Where(Function(x) x.APPROVER_US.HasValue).Select(Function(x) Session.Context.RndvUs.Where(Function(u) u.US = x.APPROVER_US.Value).Select(Function(u) New UserInfo With {
                    .SEQ = x.SEQ, .ID = u.US, .UserName = u.USERNAME, .Title = u.RndvContact.TITLE, .FirstName = u.RndvContact.FIRST_NAME,
                    .MiddleName = u.RndvContact.MIDDLE_NAME, .LastName = u.RndvContact.LAST_NAME, .Email = u.RndvContact.PRIMARY_EMAIL}).FirstOrDefault()).
                    Where(Function(u) u IsNot Nothing).ToList()}).ToList()
        End Sub

        ''' <summary>
        ''' Within each status, profile entries come before user entries. Description and
        ''' StatusDescription are carried only for the history texts built in AddApproval and in the
        ''' removal step of UpdateOrAddSpecificationTypeApprovals.
        ''' </summary>
        Private Shared Function ExtractInfo(approvalList As IEnumerable(Of ApprovalStatusInfo)) As List(Of UserProfilesAndUsersIds)
            Dim lApproverList As New List(Of UserProfilesAndUsersIds)

            For Each lFromApproval In approvalList
                ' UP differences
                For Each lUP In lFromApproval.UserProfiles
                    lApproverList.Add(
                        New UserProfilesAndUsersIds With {
                            .Ss = lFromApproval.SS,
                            .Seq = lUP.SEQ,
                            .Up = lUP.ID,
                            .CountUp = lUP.Number,
                            .Description = lUP.Description,
                            .StatusDescription = lFromApproval.SS_Description
                        }
                    )
                Next

                ' US differences
                For Each lUS In lFromApproval.Users
                    lApproverList.Add(
                        New UserProfilesAndUsersIds With {
                            .Ss = lFromApproval.SS,
                            .Seq = lUS.SEQ,
                            .Us = lUS.ID,
                            .Description = lUS.FullName,
                            .StatusDescription = lFromApproval.SS_Description
                        }
                    )
                Next
            Next
            Return lApproverList
        End Function

        ''' <summary>
        ''' SS and SEQ are left unchanged because they are the key the row was matched on, and no
        ''' history WHAT is set for an edit.
        ''' </summary>
        Private Sub UpdateApproval(aDbApp As RndvStypeApproval, aNewApp As UserProfilesAndUsersIds)
            aDbApp.APPROVER_UP = aNewApp.Up
            aDbApp.APPROVER_US = aNewApp.Us
            aDbApp.COUNT_UP = aNewApp.CountUp
        End Sub

        ''' <summary>
        ''' aSeq is the caller's next free SEQ for the status, not aInfo.Seq. An entry with a
        ''' profile is logged as an added profile; otherwise it is logged as an added user.
        ''' </summary>
        Private Sub AddApproval(aId As Decimal, aInfo As UserProfilesAndUsersIds, aSeq As Decimal)
            Dim lApproval As New RndvStypeApproval
            lApproval.STYPE = aId
            lApproval.SS = aInfo.Ss
            lApproval.SEQ = aSeq

            lApproval.APPROVER_UP = aInfo.Up
            lApproval.APPROVER_US = aInfo.Us
            lApproval.COUNT_UP = aInfo.CountUp

            lApproval.WHAT = (If(aInfo.Up IsNot Nothing, What.SF_05_APPR_AddedUP, What.SF_04_APPR_AddedUS)).ToString
            Dim lNewOldDictionary As New Dictionary(Of String, Object) From {{APPROVAL_IDENTIFIER, aInfo.Description}, {APPROVAL_STATUSDESCR, aInfo.StatusDescription}}
            lApproval.WHAT_DESCRIPTION = HistoryManagerObject.GetWhatDescription(lApproval, Nothing, Nothing, lNewOldDictionary)

            Session.Context.RndvStypeApproval.AddFast(Session.Context, lApproval)

        End Sub

        ''' <summary>
        ''' The tracked entity is mapped to a DTO, the comparison result is applied to that DTO
        ''' through SetObjectDifferenceOnly, and the DTO is mapped back onto the same entity. The
        ''' entity is then flagged untransferred, time-stamped and logged as modified.
        ''' </summary>
        Private Sub UpdateSpecificationType(aSpecificationTypeEntity As RndvStype, aComparisonResult As ComparisonResult)
            Dim lNewSpecificationTypeDTO As New SpecificationTypeDTO()
            CustomMapper.Map(aSpecificationTypeEntity, lNewSpecificationTypeDTO)
            aComparisonResult.SetObjectDifferenceOnly(lNewSpecificationTypeDTO)
            CustomMapper.Map(lNewSpecificationTypeDTO, aSpecificationTypeEntity)
            aSpecificationTypeEntity.TRANSFERRED = EOmnisBool.No
            aSpecificationTypeEntity.LAST_MODIFIED = DateTime.UtcNow
            aSpecificationTypeEntity.WHAT = What.SF_03_SpecType_Modified.ToString
        End Sub

        Private Sub InsertSpecificationType(aNewSpecificationType As SpecificationTypeDTO)
            Dim Entity = New RndvStype()
            CustomMapper.Map(aNewSpecificationType, Entity)

            ' The short description (STYPE_VALUE) must be unique, ignoring case, among rows other
            ' than this one. Otherwise SameObjectShortDesc is thrown before anything is added.
            If Session.Context.RndvStype.
                Where(Function(lStype) lStype.STYPE_VALUE.ToLower = Entity.STYPE_VALUE.ToLower AndAlso lStype.STYPE <> Entity.STYPE).
                Select(Function(lStype) lStype).Any Then Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))

            ' Get Actual Version of the LC
            Dim lLifeCycleVersionActual As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(Entity.LC, -1D)
            ' The active version of the DTO's life cycle is stored, and LOG_HS is forced to Yes
            ' whatever the DTO held.
            Entity.LC_VERSION = lLifeCycleVersionActual
            Entity.LAST_MODIFIED = DateTime.UtcNow
            Entity.WHAT = What.SF_02_SpecType_Added.ToString
            Entity.LOG_HS = EOmnisBool.Yes
            Session.Context.RndvStype.AddFast(Session.Context, Entity)
        End Sub
        Private ReadOnly Property HistoryManagerObject() As HistoryManager
            Get
                ' Created on first use with this object's Session and reused for every later
                ' history text.
                If mHistoryManager Is Nothing Then mHistoryManager = New HistoryManager(Session)
                Return mHistoryManager
            End Get
        End Property
    End Class


End Namespace
