' Business logic for component groups: it lists them, builds a blank template for a new one, loads
' one with its translations, and saves edits. Saving compares the edited DTO with the original
' using a comparer built for ComponentGroupDTO. Field changes go through UpdateGroupRecord, which
' either inserts a new RndvGr row (fresh or duplicated) or copies only the differing properties
' onto the stored entity. Translation changes are handled separately through MultiLanguage, and
' each one marks the row TRANSFERRED with a new LAST_MODIFIED. Rows whose ALLOW_MODIFY is not Yes
' accept only translation changes. All work goes through the shared Session.Context, and no method
' here calls a save on it.
Imports KellermanSoftware
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.ExtensionMethods
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace Component

#Region " Component Group class: implements Component Group business"
    ''' <exclude />
    Public Class Group
        Inherits BusinessObject
        Implements IGroup

        ''' <summary>
        ''' The session is passed to the base class, and every query below reads Session.Context
        ''' from it.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function GetHeaders() As IQueryable(Of ComponentGroupDTO) Implements IGroup.GetHeaders

            ' Groups are sorted by DESCRIPTION before mapping, and the result stays an IQueryable
            ' so callers can filter or page it further.
            Return Session.Context.RndvGr.OrderBy(Function(x) x.DESCRIPTION).Select(CustomMapper.RndvGr_Dto).AsQueryable()

        End Function

        ''' <exclude />
        Public Sub UpdateGroup(aNewGroup As ComponentGroupDTO, aOldGroup As ComponentGroupDTO) Implements IGroup.UpdateGroup

            ' One comparer is reused for both the whole-object comparison and the translations
            ' comparison below.
            Dim objectComparer As CompareNetObjects.CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ComponentGroupDTO))
            Dim differences As CompareNetObjects.ComparisonResult

            Dim alignDefDetected As Boolean = False
            ' An ID of zero marks an unsaved group. It gets a new sequence value, and the flag
            ' makes the method skip the read-only check and write translations at the end even
            ' when they are unchanged.
            If aNewGroup.ID.Value = 0D Then
                aNewGroup.ID = SequenceGenerator.GetSequence(Of RndvGr)()
                alignDefDetected = True
            End If

            If alignDefDetected = False Then
                ' The stored row is found by the old ID, so its protection applies even if the new
                ' DTO carries a different ID.
                Dim lRndvGr = (From lGr In Session.Context.RndvGr _
                                Where lGr.GR = aOldGroup.ID).SingleOrDefault
                ' For a protected row, changed translations are saved and the method returns, so
                ' any other field edits are dropped. If the translations are unchanged,
                ' ReadOnlyItem is thrown.
                If lRndvGr IsNot Nothing AndAlso Not lRndvGr.ALLOW_MODIFY = AllowModify.Yes Then 'It's not possible modify the object
                    differences = objectComparer.Compare(aNewGroup.Translations, aOldGroup.Translations)
                    If differences.Differences.Any Then
                        MultiLanguage.UpdateTranslations(aNewGroup)
                        lRndvGr.TRANSFERRED = NullableBool.Yes
                        lRndvGr.LAST_MODIFIED = CType(DateTime.UtcNow, DateTimeOffset?)
                        Exit Sub
                    End If
                    Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                End If
            End If

            ' UpdateGroupRecord runs only when some field differs, and it then chooses between
            ' insert and update.
            differences = objectComparer.Compare(aNewGroup, aOldGroup)
            If differences.Differences.Any Then
                UpdateGroupRecord(aNewGroup, differences, aOldGroup)
            End If

            ' Translations are compared after the record step. For a new group, alignDefDetected
            ' forces this block to run even without differences.
            differences = objectComparer.Compare(aNewGroup.Translations, aOldGroup.Translations)
            If differences.Differences.Any OrElse alignDefDetected Then
                Dim lRndvGr = Session.Context.RndvGr.FindFast(Session.Context, aNewGroup.ID)
                MultiLanguage.UpdateTranslations(aNewGroup)
                lRndvGr.TRANSFERRED = NullableBool.Yes
                lRndvGr.LAST_MODIFIED = CType(DateTime.UtcNow, DateTimeOffset?)
            End If

        End Sub

        ''' <summary>
        ''' Builds an unsaved template with GR zero from the ComponentGroup object definition. Its
        ''' default life cycle gives LC and LOG_HS, the active life cycle gives the version and
        ''' description, and the RndvLcTr entry with SS_FROM 1000006 leads to the status that
        ''' supplies ACTIVE, ALLOW_MODIFY and SS. Because GR is zero, UpdateGroup later assigns a
        ''' sequence ID.
        ''' </summary>
        Public Function CreateGroup() As ComponentGroupDTO Implements IGroup.CreateGroup

            Dim lTempDef = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = CType(ObjectType.ComponentGroup, Integer) Select lDef).FirstOrDefault 'Default LC 
            Dim lDefLc = (From lSs In Session.Context.RndvLcTr Where lSs.LC = lTempDef.DEF_LC AndAlso lSs.SS_FROM = 1000006D).FirstOrDefault
            Dim lNewRndvSs = (From lFlags In Session.Context.RndvSs Where lFlags.SS = lDefLc.SS_FROM).FirstOrDefault
            Dim lTempLc = (From lLifeCycle In Session.Context.RndvLc Where lLifeCycle.LC = lTempDef.DEF_LC And lLifeCycle.ACTIVE = YesNo.Yes).FirstOrDefault
            Dim lNewRndvGr = New RndvGr()
            lNewRndvGr.GR = 0D
            lNewRndvGr.ACTIVE = lNewRndvSs.ACTIVE
            lNewRndvGr.ALLOW_MODIFY = lNewRndvSs.ALLOW_MODIFY
            lNewRndvGr.SS = lNewRndvSs.SS
            lNewRndvGr.LC = lTempDef.DEF_LC
            lNewRndvGr.LC_VERSION = lTempLc.VERSION
            lNewRndvGr.LOG_HS = lTempDef.LOG_HS

            Dim lNewGroup = New ComponentGroupDTO()
            CustomMapper.Map(lNewRndvGr, lNewGroup)
            lNewGroup.LifeCycleDescription = lTempLc.DESCRIPTION
            Return lNewGroup
        End Function

        ''' <summary>
        ''' Returns Nothing when no row has this ID. Otherwise it returns the mapped DTO with its
        ''' translations and localizable properties, the shape UpdateGroup later receives as the old
        ''' group.
        ''' </summary>
        Public Function GetFull(ByVal id As Decimal) As ComponentGroupDTO Implements IGroup.GetFull

            Dim lGroup = Session.Context.RndvGr.FindFast(Session.Context, id)
            If lGroup IsNot Nothing Then

                Dim newGroup As New ComponentGroupDTO()
                CustomMapper.Map(lGroup, newGroup)
                'get translations
                newGroup.Translations = MultiLanguage.GetTranslations(newGroup)
                newGroup.LocalizableProperties = MultiLanguage.GetProperties(newGroup)

                Return newGroup
            End If

            Return Nothing
        End Function

        Private Sub UpdateGroupRecord(aNewGroup As ComponentGroupDTO, aComparisonResult As CompareNetObjects.ComparisonResult, aOldGroup As ComponentGroupDTO)

            Dim lGroup = Session.Context.RndvGr.FindFast(Session.Context, aNewGroup.ID)

            ' A missing row means insert. An old ID of zero is a brand-new group, and any other
            ' old ID saves the edit as a duplicate of that group.
            If lGroup Is Nothing Then 'Insert the new Group info

                If aOldGroup.ID = 0D Then
                    InsertGroup(aNewGroup)
                Else
                    InsertGroup(aNewGroup, aOldGroup)
                End If

            Else : UpdateGroup(lGroup, aComparisonResult)
            End If

        End Sub

        ''' <summary>
        ''' The entity is copied to a DTO so SetObjectDifferenceOnly can apply only the compared
        ''' differences, leaving other stored fields untouched. The result is then mapped back and
        ''' the audit fields are stamped.
        ''' </summary>
        Private Sub UpdateGroup(aGroup As RndvGr, aComparisonResult As CompareNetObjects.ComparisonResult)

            Dim lNewGroup = New ComponentGroupDTO()
            CustomMapper.Map(aGroup, lNewGroup)
            aComparisonResult.SetObjectDifferenceOnly(lNewGroup)
            CustomMapper.Map(lNewGroup, aGroup)
            aGroup.LAST_MODIFIED = CType(DateTime.UtcNow, DateTimeOffset?)
            aGroup.TRANSFERRED = NullableBool.Yes
            aGroup.WHAT = What.UpdateRecord.ToString()
            Session.Context.Entry(aGroup).CurrentValues.SetValues(aGroup)
        End Sub

        ''' <summary>
        ''' Status fields come from the same default life cycle lookup as CreateGroup and override
        ''' whatever the DTO carried.
        ''' </summary>
        Private Sub InsertGroup(aNewGroup As ComponentGroupDTO, Optional aOldGroup As ComponentGroupDTO = Nothing)

            Dim lNewGroup = New RndvGr()
            CustomMapper.Map(aNewGroup, lNewGroup)
            Dim lTempDef = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = CType(ObjectType.ComponentGroup, Integer) Select lDef).FirstOrDefault 'Default LC 
            Dim lDefLc = (From lSs In Session.Context.RndvLcTr Where lSs.LC = lTempDef.DEF_LC AndAlso lSs.SS_FROM = 1000006D).FirstOrDefault
            Dim lRndvSs = (From lFlags In Session.Context.RndvSs Where lFlags.SS = lDefLc.SS_FROM).FirstOrDefault
            lNewGroup.ALLOW_MODIFY = lRndvSs.ALLOW_MODIFY
            lNewGroup.ACTIVE = lRndvSs.ACTIVE
            lNewGroup.SS = lRndvSs.SS

            If aOldGroup Is Nothing Then
                lNewGroup.WHAT = What.NewRecord.ToString()
            Else
                ' For a duplicate, the old group is mapped to an entity so the audit description
                ' can refer to the source record.
                Dim lAuditGroup = New RndvGr()
                CustomMapper.Map(aOldGroup, lAuditGroup)
                lNewGroup.WHAT = What.DuplicateRecord.ToString()
                lNewGroup.SetAuditWhatDescription(lNewGroup.WHAT, Session, lAuditGroup, Nothing)
            End If

            ' SHORT_DESC must be unique among other rows, ignoring case. For example, "Bolts"
            ' clashes with an existing "BOLTS" stored under a different GR.
            Dim samePartNumberExists = (From lGr In Session.Context.RndvGr
                                 Where lGr.SHORT_DESC.ToLower() = lNewGroup.SHORT_DESC.ToLower() _
                                    AndAlso lGr.GR <> lNewGroup.GR).Any()
            If samePartNumberExists Then
                Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
            End If

            ' LOG_HS is forced to No here, whereas CreateGroup copied it from the object
            ' definition.
            lNewGroup.LAST_MODIFIED = CType(DateTime.UtcNow, DateTimeOffset?)
            lNewGroup.LOG_HS = NullableBool.No
            Session.Context.RndvGr.AddFast(Session.Context, lNewGroup)
        End Sub

    End Class
#End Region

End Namespace
