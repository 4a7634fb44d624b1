' Copies a sample's parameter groups to another sample, evaluates an assignment frequency against
' a sample, and provides private helpers that prepare, check and insert parameter group rows.
' CopyParameterGroups reads the source rows untracked and re-keys each to the destination sample.
' It inserts each row, records a ParameterGroupCreated event, and returns DTOs with the copied
' attributes and parameters and the access rights. AddParameterGroup rejects an existing (sample,
' group, node) key, maps a stub field by field into a new row, inserts it and records the same
' event. The stub helpers reset, load or check stubs before they are saved.
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.AssignmentFrequency
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.DeepCopy
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.MultiTimezone.NodaTime
Imports TimeZone = RnD.MultiTimezone.NodaTime.TimeZone

Namespace Sample
Partial Public Class SampleParameterGroups
    Inherits SavableBusinessObject(Of InitializerStub, ParameterGroupStub, ParameterGroupFullDTO)
    Implements ISampleParameterGroups

#Region "Public Methods"

    Friend Overloads Function CopyParameterGroups(aSourceSampleId As Decimal, aDestinationSampleId As Decimal) As IEnumerable(Of ParameterGroupFullDTO)
        Dim lParameterGroups = New List(Of ParameterGroupFullDTO)
        ' AsNoTracking means the context does not track these entities, so changing SC below and
        ' passing them to AddFast leaves the source rows unchanged.
        Dim lSourceParameterGroups = (From lScPg In Session.Context.RndvScPg.AsNoTracking
            Where lScPg.SC = aSourceSampleId).ToList

        For Each lParameterGroup As RndvScPg In lSourceParameterGroups
            ' Copies the attribute rows that match the source sample and this group's PG and
            ' PGNODE to the destination sample. The filter names aSourceSampleId explicitly rather
            ' than reading the row's SC, which is overwritten next.
            Dim lAttributes = Attributes.CopyAttributes(Session.Context.RndvScPgAu, Function(x) x.SC = aSourceSampleId AndAlso x.PG = lParameterGroup.PG AndAlso x.PGNODE = lParameterGroup.PGNODE, aDestinationSampleId)

            ' Prepare for insert
            lParameterGroup.SC = aDestinationSampleId
            ' The copy starts fresh: results and execution dates are cleared, the assign date is
            ' now, and status is 1000000D, the same status AddParameterGroup forces on new groups.
            With lParameterGroup
                .VALUE_F = Nothing
                .VALUE_S = Nothing
                .WHAT = EnumExtensions.GetDescription(What.ParameterGroupCopied)
                .EXEC_END_DATE = Nothing
                .EXEC_START_DATE = Nothing
                .ASSIGN_DATE = TimeZone.ClientTimeZoneNow
                .SS = 1000000D
                ' The life cycle version is taken from the session cache keyed by LC; the factory
                ' runs only when no entry exists, so groups that share a life cycle reuse one
                ' lookup.
                .LC_VERSION = Session.Cache.LifeCycleVersionCache.GetOrAdd(.LC, Function(aLifeCycleId) VersionValidator.GetActiveVersion(Of RndvLc)(aLifeCycleId, -1D))
            End With

            Session.Context.RndvScPg.AddFast(Session.Context, lParameterGroup)
            ' The event carries the copied profile version and an empty SS_TO, matching the event
            ' written by AddParameterGroup.
            InsertEvent(lParameterGroup, EventType.ParameterGroupCreated, New CustomKeyValuePair(Of String, Object)("PP_VERSION", lParameterGroup.PP_VERSION),
                        New CustomKeyValuePair(Of String, Object)("SS_TO", Nothing))

            Dim lParameterGroupDto = New ParameterGroupFullDTO()
            CustomMapper.Map(lParameterGroup, lParameterGroupDto)
            ' PG and PGNODE are unchanged from the source row, so the parameters are copied for
            ' the same group and node, from the source sample to the destination sample.
            lParameterGroupDto.Parameters = SampleParameters.CopyParameters(lParameterGroup.PG, lParameterGroup.PGNODE, aSourceSampleId, aDestinationSampleId)
            lParameterGroupDto.Attributes = lAttributes
            ' Access rights are read from the newly inserted row, not from the source group.
            lParameterGroupDto.AccessRights = AccessRights.GetAll(lParameterGroup)

            lParameterGroups.Add(lParameterGroupDto)
        Next

        Return lParameterGroups
    End Function

    ''' <summary>
    ''' Wraps the sample with id aParentId, loaded lazily, in a frequency context that maps through
    ''' Copy, then evaluates aEntity's assignment frequency for ObjectType.Sample at aReferenceDate.
    ''' The Using block disposes the context after the result is computed.
    ''' </summary>
    Public Overloads Function GetAssignmentResult(aParentId As Decimal, aEntity As IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean Implements ISampleParameterGroups.GetAssignmentResult
        Using lFrequencyContext = New CustomAssignmentFrequencyContext(Of SampleFullDTO, SampleFullDTO, RnD.Model.ISample)(Session, True)
            lFrequencyContext.SetMapper(Sub(src, dst) Copy(src, dst)).SetContextSourceObject(Sample.GetLazy(aParentId, True))
            Return AssignmentFrequency.GetAssignmentResult(aEntity, ObjectType.Sample, aReferenceDate, lFrequencyContext.ContextResolver, True)
        End Using
    End Function

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Prepares a stub for manual addition: it clears result values, executors and execution dates,
    ''' assigns the group to the current user now, and marks it manually added with reanalysis 0 and
    ''' node 0.
    ''' </summary>
    Private Sub InitialiseParameterGroupStub(aParameterGroupStub As ParameterGroupStub)
        aParameterGroupStub.ValueF = Nothing
        aParameterGroupStub.ValueS = Nothing
        aParameterGroupStub.ExecutionStartDate = Nothing
        aParameterGroupStub.ExecutionEndDate = Nothing
        aParameterGroupStub.Executor = Nothing
        aParameterGroupStub.PlannedExecutor = Nothing
        aParameterGroupStub.ManuallyEntered = NullableBool.Undefined
        aParameterGroupStub.AssignDate = TimeZone.ClientTimeZoneNow
        aParameterGroupStub.AssignedBy = Session.User.UserId
        aParameterGroupStub.ManuallyAdded = NullableBool.True
        aParameterGroupStub.Reanalysis = 0
        aParameterGroupStub.ParameterGroupNode = 0
        ' An Undefined delay unit becomes Day; any other unit is kept as given.
        aParameterGroupStub.DelayUnit = If(aParameterGroupStub.DelayUnit = DelayUnit.Undefined, DelayUnit.Day, aParameterGroupStub.DelayUnit)
        aParameterGroupStub.ReferenceDate = TimeZone.ClientTimeZoneNow
        aParameterGroupStub.ParameterGroupClass = String.Empty
        aParameterGroupStub.AssignDate = TimeZone.ClientTimeZoneNow
    End Sub

    ''' <summary>
    ''' Loads the stored row for the DTO's sample, group and node and turns it into a stub. A
    ''' missing row raises a translated error that includes the DTO's short description.
    ''' </summary>
    Private Function GetExistingParameterGroupStub(aAssignableParameterProfileDTO As MixedParameterGroupDTO) As ParameterGroupStub
        Dim lExistingSampleInfoCard As RndvScPg = Session.Context.RndvScPg.FindFast(Session.Context, aAssignableParameterProfileDTO.Sample, aAssignableParameterProfileDTO.ParameterGroup, aAssignableParameterProfileDTO.ParameterGroupNode)
        If lExistingSampleInfoCard Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("ParameterGroupNotFound"), aAssignableParameterProfileDTO.ShortDescription))
        End If

        Dim lParameterGroupStub As New ParameterGroupStub()
        CustomMapper.Map(lExistingSampleInfoCard, lParameterGroupStub)

        ' The stub of the existing group is saved as an update.
        lParameterGroupStub.ModifyFlag = ModifyFlag.Update

        ' Each parameter is stamped with the group's sample before assignment so that the
        ' parameters and the group refer to the same sample. An empty or null parameter list
        ' leaves the stub without parameter changes.
        If aAssignableParameterProfileDTO.Parameters IsNot Nothing AndAlso aAssignableParameterProfileDTO.Parameters.Any Then
            For Each lParameter As MixedParameterDTO In aAssignableParameterProfileDTO.Parameters
                lParameter.Sample = aAssignableParameterProfileDTO.Sample
            Next
            SampleParameters.SetParametersForAssignment(aAssignableParameterProfileDTO, lParameterGroupStub)
        End If

        Return lParameterGroupStub
    End Function

    ''' <summary>
    ''' A parameter profile version is required only for flags other than Update, None, Delete and
    ''' Assignment. Stubs with any of those four flags pass without a check.
    ''' </summary>
    Private Shared Sub CheckParameterGroupVersion(aParameterGroup As ParameterGroupStub)
        If aParameterGroup.ModifyFlag <> ModifyFlag.Update AndAlso aParameterGroup.ModifyFlag <> ModifyFlag.None AndAlso aParameterGroup.ModifyFlag <> ModifyFlag.Delete AndAlso aParameterGroup.ModifyFlag <> ModifyFlag.Delete AndAlso aParameterGroup.ModifyFlag <> ModifyFlag.Assignment Then
            Dim lVersion As Decimal? = aParameterGroup.ParameterProfileVersion
            If Not lVersion.HasValue Then
                Throw New BusinessException(String.Format(CustomConstants.Culture, "Version of the parameter profile with the Username ""{0}"" is not valid!", aParameterGroup.ParameterGroup))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each of the five flags is rejected only when it is explicitly False; True and Undefined both
    ''' pass. InitialiseParameterGroupStub sets ManuallyAdded to True, so stubs it prepares pass
    ''' that check.
    ''' </summary>
    Private Shared Sub ValidateParameterGroupValues(aParameterGroup As ParameterGroupStub)
        If aParameterGroup.ManuallyEntered = NullableBool.False Then
            Throw New BusinessException(BusinessError.ManuallyEntered)
        End If
        If aParameterGroup.ConfirmAssign = NullableBool.False Then
            Throw New BusinessException(BusinessError.PgConfirmAssign)
        End If
        If aParameterGroup.AllowAnyParameter = NullableBool.False Then
            Throw New BusinessException(BusinessError.AllowAnyPr)
        End If
        If aParameterGroup.NeverCreateMethods = NullableBool.False Then
            Throw New BusinessException(BusinessError.AllowAnyMt)
        End If
        If aParameterGroup.ManuallyAdded = NullableBool.False Then
            Throw New BusinessException(BusinessError.ManuallyAdded)
        End If
    End Sub

    ''' <summary>
    ''' Inserts a new group row built from the stub and returns its DTO. The key (sample, group,
    ''' node) must not already exist, otherwise a translated error names the existing group's short
    ''' description.
    ''' </summary>
    Private Function AddParameterGroup(aParameterGroup As ParameterGroupStub, aEvent As EventType) As ParameterGroupFullDTO
        Dim lExistingRndvScPg As RndvScPg = Session.Context.RndvScPg.FindFast(Session.Context, aParameterGroup.SampleId, aParameterGroup.ParameterGroup, aParameterGroup.ParameterGroupNode)
        If lExistingRndvScPg IsNot Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("ParameterGroupExists"), lExistingRndvScPg.PG_SHORT_DESC))
        End If

        ' Values are formatted on the stub before they are copied, so the stored VALUE_F and
        ' VALUE_S reflect the formatter's output.
        aParameterGroup.FormatValues(ValueFormatter)
        aParameterGroup.Status = 1000000D

        Dim lRndvScPg As New RndvScPg
        lRndvScPg.SC = aParameterGroup.SampleId
        lRndvScPg.PG = aParameterGroup.ParameterGroup
        lRndvScPg.PG_SHORT_DESC = aParameterGroup.ShortDescription
        lRndvScPg.PGNODE = aParameterGroup.ParameterGroupNode
        lRndvScPg.PP_VERSION = aParameterGroup.ParameterProfileVersion
        lRndvScPg.CONTEXT = aParameterGroup.Context
        lRndvScPg.CONTEXT_KEY1 = aParameterGroup.ContextKey1
        lRndvScPg.CONTEXT_KEY2 = aParameterGroup.ContextKey2
        lRndvScPg.CONTEXT_KEY3 = aParameterGroup.ContextKey3
        lRndvScPg.CONTEXT_KEY4 = aParameterGroup.ContextKey4
        lRndvScPg.CONTEXT_KEY5 = aParameterGroup.ContextKey5
        lRndvScPg.DESCRIPTION = aParameterGroup.Description
        lRndvScPg.VALUE_F = aParameterGroup.ValueF
        lRndvScPg.VALUE_S = aParameterGroup.ValueS
        lRndvScPg.UNIT = aParameterGroup.Unit
        lRndvScPg.EXECUTOR = aParameterGroup.Executor
        lRndvScPg.PLANNED_EXECUTOR = aParameterGroup.PlannedExecutor
        lRndvScPg.MANUALLY_ENTERED = aParameterGroup.ManuallyEntered
        lRndvScPg.ASSIGN_DATE = aParameterGroup.AssignDate
        lRndvScPg.ASSIGNED_BY = aParameterGroup.AssignedBy
        lRndvScPg.MANUALLY_ADDED = aParameterGroup.ManuallyAdded
        lRndvScPg.FORMAT = aParameterGroup.Format
        lRndvScPg.CONFIRM_ASSIGN = aParameterGroup.ConfirmAssign
        lRndvScPg.ALLOW_ANY_PR = aParameterGroup.AllowAnyParameter
        lRndvScPg.NEVER_CREATE_METHODS = aParameterGroup.NeverCreateMethods
        ' A missing delay is stored as 0, so a stub with Delay Nothing yields DELAY = 0.
        lRndvScPg.DELAY = If(aParameterGroup.Delay Is Nothing, 0, aParameterGroup.Delay)
        lRndvScPg.DELAY_UNIT = aParameterGroup.DelayUnit
        lRndvScPg.REANALYSIS = aParameterGroup.Reanalysis
        lRndvScPg.PG_CLASS = aParameterGroup.ParameterGroupClass
        lRndvScPg.LOG_HS = aParameterGroup.LogHistory
        lRndvScPg.LC = aParameterGroup.LifeCycle
        lRndvScPg.LC_VERSION = aParameterGroup.LifeCycleVersion
        lRndvScPg.SS = aParameterGroup.Status
        ' New rows always start inactive and not modifiable, whatever the stub holds.
        lRndvScPg.ACTIVE = NullableBool.False
        lRndvScPg.ALLOW_MODIFY = AllowModify.No
        ' WHAT describes the caller's event, while the event recorded below is always
        ' ParameterGroupCreated.
        lRndvScPg.WHAT = EnumExtensions.GetDescription(aEvent)

        Session.Context.RndvScPg.AddFast(Session.Context, lRndvScPg)

        ' When the sample is found in the context, the new row is also added to its parameter
        ' group collection. When the sample is not found, the row is still inserted.
        Dim lSample As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, lRndvScPg.SC)
        If lSample IsNot Nothing Then
            lSample.RndvScPg.Add(lRndvScPg)
        End If
        InsertEvent(lRndvScPg, EventType.ParameterGroupCreated, New CustomKeyValuePair(Of String, Object)("PP_VERSION", lRndvScPg.PP_VERSION),
                    New CustomKeyValuePair(Of String, Object)("SS_TO", Nothing))

        Dim lParameterGroupDto As New ParameterGroupFullDTO
        CustomMapper.Map(lRndvScPg, lParameterGroupDto)
        ' Position is not stored on the row, so it is copied from the stub to the returned DTO.
        lParameterGroupDto.Position = aParameterGroup.Position

        Return lParameterGroupDto
    End Function

#End Region

End Class
End Namespace
