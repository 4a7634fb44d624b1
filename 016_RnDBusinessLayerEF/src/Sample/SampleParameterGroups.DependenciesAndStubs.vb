' Supplies the lazily created helper objects and the private routines that build and save a
' sample's parameter groups for this business class. Each helper property creates its object on
' first read from the shared Session and reuses it afterwards. Assignment starts in
' GetParameterGroupStubWithAssignmentFrequency. It gets a stub either from a looked-up parameter
' profile or, for profile id -6, from a stub filled with fixed values, then lets SampleParameters
' add parameter details under a custom assignment-frequency context. UpdateParameterGroup copies
' an edited stub onto the stored row, inserts a ChangesInAssignment event and maps the row back to
' a full DTO.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Exceptions

Namespace Sample
    ''' <summary>
    '''   Business logic class responsible for operations related to sample's parameter groups.
    ''' </summary>
    Partial Public Class SampleParameterGroups
        Inherits SavableBusinessObject(Of InitializerStub, ParameterGroupStub, ParameterGroupFullDTO)
        Implements ISampleParameterGroups

        ''' <summary>
        ''' Backing fields for the lazy properties below; each stays Nothing until its property is
        ''' first read.
        ''' </summary>
        Private mSample As Sample
        Private mAssignmentFrequency As AssignmentFrequency.AssignmentFrequency
        Private mSampleParameterGroupAttributes As SampleParameterGroupAttributes
        Private mTimeZone As Timezone.TimeZone
        Private mContextKeys As ContextKeys.ContextKey
        Private mSampleParameterGroupAccessRights As SampleParameterGroupAccessRights

        ''' <summary>
        ''' Created on first access with the current Session and reused by every later caller on
        ''' this instance; the properties below follow the same pattern.
        ''' </summary>
        Private ReadOnly Property Sample As Sample
            Get
                If mSample Is Nothing Then
                    mSample = New Sample(Session)
                End If
                Return mSample
            End Get
        End Property

        Private ReadOnly Property AssignmentFrequency As AssignmentFrequency.AssignmentFrequency
            Get
                If mAssignmentFrequency Is Nothing Then
                    mAssignmentFrequency = New AssignmentFrequency.AssignmentFrequency(Session)
                End If
                Return mAssignmentFrequency
            End Get
        End Property

        ''' <summary>
        ''' Exposes the SampleParameterGroupAttributes helper under the shorter name Attributes.
        ''' </summary>
        Private ReadOnly Property Attributes As SampleParameterGroupAttributes
            Get
                If mSampleParameterGroupAttributes Is Nothing Then
                    mSampleParameterGroupAttributes = New SampleParameterGroupAttributes(Session)
                End If
                Return mSampleParameterGroupAttributes
            End Get
        End Property

        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property

        Private ReadOnly Property ContextKeys As ContextKeys.ContextKey
            Get
                If mContextKeys Is Nothing Then
                    mContextKeys = New ContextKeys.ContextKey(Session)
                End If
                Return mContextKeys
            End Get
        End Property

        Private ReadOnly Property AccessRights As SampleParameterGroupAccessRights
            Get
                If mSampleParameterGroupAccessRights Is Nothing Then
                    mSampleParameterGroupAccessRights = New SampleParameterGroupAccessRights(Session)
                End If
                Return mSampleParameterGroupAccessRights
            End Get
        End Property

#Region "Private methods"

        ''' <summary>
        ''' Builds the stub through GetParameterGroupStubFromParameterProfile, then fills in its
        ''' parameter details and restores its position from the requested DTO.
        ''' </summary>
        Private Function GetParameterGroupStubWithAssignmentFrequency(aUvsc As SampleSequenceRecord, aAssignableParameterProfileDTO As MixedParameterGroupDTO) As ParameterGroupStub
            Dim lParameterGroupStub = GetParameterGroupStubFromParameterProfile(aAssignableParameterProfileDTO, aUvsc)

            ' Nothing comes back when the profile information reports a negative version; it is
            ' passed on to the caller with no parameter details added.
            If lParameterGroupStub Is Nothing Then
                Return Nothing
            End If

            ' The context is disposed at End Using, so SetContextResolver and
            ' InitParameterGroupDetails both run while it is still open.
            Using lCustomAssignmentFrequencyContext As New AssignmentFrequency.CustomAssignmentFrequencyContext(Of ParameterGroupStub, ParameterGroupFullDTO, IParameterGroup)(Session, True)

                ' The mapper first maps the stub with no target object, then maps that result onto
                ' the DTO.
                lCustomAssignmentFrequencyContext.SetMapper(Sub(stub, dto) CustomMapper.Map(CustomMapper.Map(stub, Nothing), dto))
                ' The stub being assigned is the context's source object, so context values are
                ' resolved from this group.
                lCustomAssignmentFrequencyContext.SetContextSourceObject(lParameterGroupStub)
                ' The resolver is set on SampleParameters before InitParameterGroupDetails runs
                ' below.
                SampleParameters.SetContextResolver(lCustomAssignmentFrequencyContext.ContextResolver)

                ' The flag is reset to None on the group, and None is also the flag passed for the
                ' parameter details.
                lParameterGroupStub.ModifyFlag = ModifyFlag.None
                Dim lParameters = SampleParameters.InitParameterGroupDetails(lParameterGroupStub, ModifyFlag.None)
                lParameterGroupStub.Parameters = lParameters

                ' Position is copied from the requested DTO after the details are set, so the
                ' requested ordering is kept.
                lParameterGroupStub.Position = aAssignableParameterProfileDTO.Position
            End Using
            Return lParameterGroupStub
        End Function

        ''' <summary>
        ''' Looks up the stored row by sample id, parameter group and node. A missing row raises
        ''' ObjectConcurrencyConflict instead of inserting a new row.
        ''' </summary>
        Private Function UpdateParameterGroup(aParameterGroup As ParameterGroupStub, aEventType As EventType) As ParameterGroupFullDTO
            Dim pg = Session.Context.RndvScPg.FindFast(Session.Context, aParameterGroup.SampleId, aParameterGroup.ParameterGroup, aParameterGroup.ParameterGroupNode)
            If pg Is Nothing Then
                Throw New BusinessException(BusinessError.ObjectConcurrencyConflict)
            End If

            ' Formatting runs on the stub before the copy, so VALUE_F and VALUE_S receive the
            ' values the ValueFormatter produced.
            aParameterGroup.FormatValues(ValueFormatter)

            pg.DESCRIPTION = aParameterGroup.Description
            pg.VALUE_F = aParameterGroup.ValueF
            pg.VALUE_S = aParameterGroup.ValueS
            pg.UNIT = aParameterGroup.Unit
            pg.EXECUTOR = aParameterGroup.Executor
            pg.PLANNED_EXECUTOR = aParameterGroup.PlannedExecutor
            pg.MANUALLY_ENTERED = aParameterGroup.ManuallyEntered
            pg.ASSIGN_DATE = aParameterGroup.AssignDate
            pg.ASSIGNED_BY = aParameterGroup.AssignedBy
            pg.MANUALLY_ADDED = aParameterGroup.ManuallyAdded
            pg.FORMAT = aParameterGroup.Format
            pg.CONFIRM_ASSIGN = aParameterGroup.ConfirmAssign
            pg.ALLOW_ANY_PR = aParameterGroup.AllowAnyParameter
            pg.NEVER_CREATE_METHODS = aParameterGroup.NeverCreateMethods
            ' A missing delay is stored as zero. For example, Delay Nothing gives DELAY 0, and
            ' Delay 3 gives 3.
            pg.DELAY = If(aParameterGroup.Delay Is Nothing, 0D, aParameterGroup.Delay.Value)
            pg.DELAY_UNIT = aParameterGroup.DelayUnit
            pg.PG_CLASS = aParameterGroup.ParameterGroupClass
            pg.LOG_HS = aParameterGroup.LogHistory
            ' ALLOW_MODIFY is always set to ModifyAllowed here, whatever the stub holds.
            pg.ALLOW_MODIFY = AllowModify.ModifyAllowed
            pg.EXEC_START_DATE = aParameterGroup.ExecutionStartDate
            pg.EXEC_END_DATE = aParameterGroup.ExecutionEndDate
            ' WHAT holds the description of the caller's event type, while the event inserted
            ' below is always ChangesInAssignment.
            pg.WHAT = aEventType.GetDescription()

            ' The event carries the row's PP_VERSION and an SS_TO entry whose value is Nothing.
            InsertEvent(pg, EventType.ChangesInAssignment, New CustomKeyValuePair(Of String, Object)("PP_VERSION", pg.PP_VERSION), New CustomKeyValuePair(Of String, Object)("SS_TO", Nothing))

            ' The DTO is mapped from the updated row rather than from the stub, so it shows the
            ' stored values; only Position comes from the stub.
            Dim lParameterGroupFullDto = New ParameterGroupFullDTO()
            CustomMapper.Map(pg, lParameterGroupFullDto)
            lParameterGroupFullDto.Position = aParameterGroup.Position

            Return lParameterGroupFullDto
        End Function

        ''' <summary>
        ''' Takes one of two paths. Profile id -6 builds a stub from fixed values without any
        ''' database lookup. Any other id must match a stored profile by id, version, context and
        ''' all five context keys.
        ''' </summary>
        Private Function GetParameterGroupStubFromParameterProfile(aAssignableParameterProfileDTO As MixedParameterGroupDTO, aUvsc As SampleSequenceRecord) As ParameterGroupStub
            If aAssignableParameterProfileDTO.ParameterProfileId = -6 Then ' Slashes parameter profile
                Dim lDefaultParameterGroupStub As New ParameterGroupStub()

                Log.InfoFormat("Setting slash ('/') parameter group.")
                SetSlashParameterGroupStub(aAssignableParameterProfileDTO, lDefaultParameterGroupStub, aUvsc)
                Return lDefaultParameterGroupStub
            End If

            ' If no profile matches, the error text is logged and a BusinessException is thrown.
            ' The translated message is formatted with the version and the five keys as its six
            ' arguments.
            Dim lPpStub = Session.Context.RndvPp.FindFast(Session.Context, aAssignableParameterProfileDTO.ParameterProfileId, aAssignableParameterProfileDTO.ParameterProfileVersion, aAssignableParameterProfileDTO.Context, aAssignableParameterProfileDTO.CONTEXT_KEY1, aAssignableParameterProfileDTO.CONTEXT_KEY2, aAssignableParameterProfileDTO.CONTEXT_KEY3, aAssignableParameterProfileDTO.CONTEXT_KEY4, aAssignableParameterProfileDTO.CONTEXT_KEY5)
            If lPpStub Is Nothing Then
                Dim errorText = $"Parameter profile with Id '{aAssignableParameterProfileDTO.ParameterProfileId}', version '{aAssignableParameterProfileDTO.ParameterProfileVersion}', ppkey1 '{aAssignableParameterProfileDTO.CONTEXT_KEY1}', ppkey2 '{aAssignableParameterProfileDTO.CONTEXT_KEY2}', ppkey3 '{aAssignableParameterProfileDTO.CONTEXT_KEY3}', ppkey4 '{aAssignableParameterProfileDTO.CONTEXT_KEY4}' and ppkey5 '{aAssignableParameterProfileDTO.CONTEXT_KEY5}' was not found!"
                Log.ErrorFormat(errorText)
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterProfileNotFound"), aAssignableParameterProfileDTO.ParameterProfileVersion, aAssignableParameterProfileDTO.CONTEXT_KEY1, aAssignableParameterProfileDTO.CONTEXT_KEY2, aAssignableParameterProfileDTO.CONTEXT_KEY3, aAssignableParameterProfileDTO.CONTEXT_KEY4, aAssignableParameterProfileDTO.CONTEXT_KEY5))
            End If

            ' A second lookup with the same key values. Its version decides whether a stub is
            ' built at all: a negative version returns Nothing.
            Dim lPpInfo = New ParameterProfileInformation(Session, aAssignableParameterProfileDTO.ParameterProfileId, aAssignableParameterProfileDTO.ParameterProfileVersion, aAssignableParameterProfileDTO.Context, aAssignableParameterProfileDTO.CONTEXT_KEY1, aAssignableParameterProfileDTO.CONTEXT_KEY2, aAssignableParameterProfileDTO.CONTEXT_KEY3, aAssignableParameterProfileDTO.CONTEXT_KEY4, aAssignableParameterProfileDTO.CONTEXT_KEY5)

            If lPpInfo.ParameterProfileVersion < 0 Then
                Return Nothing
            End If

            Log.InfoFormat("Initializing parameter group.")
            ' The stub starts from the profile information, and the fields below override it with
            ' the sample's own values.
            Dim lParameterGroupStub As ParameterGroupStub = InitParameterGroup(lPpInfo)

            lParameterGroupStub.SampleId = aUvsc.SC
            lParameterGroupStub.ShortDescription = lPpStub.SHORT_DESC
            ' Template and TemplateVersion read aUvsc.ST and ST_VERSION through .Value, so both
            ' must hold values, or InvalidOperationException is thrown.
            lParameterGroupStub.Template = New Nullable(Of Decimal)(aUvsc.ST.Value)
            lParameterGroupStub.TemplateVersion = New Nullable(Of Decimal)(aUvsc.ST_VERSION.Value)
            lParameterGroupStub.ModifyFlag = ModifyFlag.None
            ' The version comes from the requested DTO, not from lPpInfo.
            lParameterGroupStub.ParameterProfileVersion = aAssignableParameterProfileDTO.ParameterProfileVersion

            Log.InfoFormat("Setting parameters.")
            ' Parameters are set last, after the stub's sample, template and version fields are in
            ' place.
            SampleParameters.SetParametersForAssignment(aAssignableParameterProfileDTO, lParameterGroupStub)
            Return lParameterGroupStub
        End Function

        ''' <summary>
        ''' Fills up the empty parameter group stub with forced values.
        ''' </summary>
        ''' <param name="aAssignableParameterProfileDTO">Parameter profile dto containing forced values.</param>
        ''' <param name="lDefaultParameterGroupStub">Empty parameter group stub to which the forced values are added.</param>
        ''' <param name="aUvsc">Uvsc DTO.</param>
        Private Sub SetSlashParameterGroupStub(aAssignableParameterProfileDTO As MixedParameterGroupDTO, lDefaultParameterGroupStub As ParameterGroupStub, aUvsc As SampleSequenceRecord)
            ' The order matters: initialise first, then map the DTO onto the stub, then set fields
            ' explicitly. Each assignment after the mapping overrides whatever the mapper wrote.
            ' For example, ParameterGroup ends up equal to the profile id, -6.
            InitialiseParameterGroupStub(lDefaultParameterGroupStub)
            lDefaultParameterGroupStub.SampleId = aUvsc.SC
            lDefaultParameterGroupStub.Template = New Nullable(Of Decimal)(aUvsc.ST.Value)
            lDefaultParameterGroupStub.TemplateVersion = New Nullable(Of Decimal)(aUvsc.ST_VERSION.Value)
            lDefaultParameterGroupStub.ModifyFlag = ModifyFlag.None
            CustomMapper.Map(aAssignableParameterProfileDTO, lDefaultParameterGroupStub)
            lDefaultParameterGroupStub.ParameterGroup = aAssignableParameterProfileDTO.ParameterProfileId
            lDefaultParameterGroupStub.ShortDescription = "/"
            lDefaultParameterGroupStub.ParameterProfileVersion = aAssignableParameterProfileDTO.ParameterProfileVersion
            lDefaultParameterGroupStub.Context = aAssignableParameterProfileDTO.Context
            lDefaultParameterGroupStub.ContextKey1 = aAssignableParameterProfileDTO.CONTEXT_KEY1
            lDefaultParameterGroupStub.ContextKey2 = aAssignableParameterProfileDTO.CONTEXT_KEY2
            lDefaultParameterGroupStub.ContextKey3 = aAssignableParameterProfileDTO.CONTEXT_KEY3
            lDefaultParameterGroupStub.ContextKey4 = aAssignableParameterProfileDTO.CONTEXT_KEY4
            lDefaultParameterGroupStub.ContextKey5 = aAssignableParameterProfileDTO.CONTEXT_KEY5
            ' Fixed defaults for this stub: a delay of 0 days, an empty class, life cycle 0 with
            ' version 0, description "/", marked as manually added, no assignment confirmation,
            ' and any parameter allowed.
            lDefaultParameterGroupStub.NeverCreateMethods = NullableBool.False
            lDefaultParameterGroupStub.Delay = 0
            lDefaultParameterGroupStub.DelayUnit = DelayUnit.Day
            lDefaultParameterGroupStub.ParameterGroupClass = ""
            lDefaultParameterGroupStub.LifeCycle = 0
            lDefaultParameterGroupStub.LifeCycleVersion = 0
            lDefaultParameterGroupStub.Description = "/"
            lDefaultParameterGroupStub.ManuallyAdded = NullableBool.True
            lDefaultParameterGroupStub.ConfirmAssign = NullableBool.False
            lDefaultParameterGroupStub.AllowAnyParameter = NullableBool.True
            ' As in the profile path, parameters are set last, once the stub's identity and
            ' context fields are filled in.
            SampleParameters.SetParametersForAssignment(aAssignableParameterProfileDTO, lDefaultParameterGroupStub)
        End Sub

#End Region

    End Class
End Namespace
