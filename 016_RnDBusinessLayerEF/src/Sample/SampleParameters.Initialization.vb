Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    ''' <summary>
    ''' The parameters of a new parameter group: one stub per measurement of each parameter of the
    ''' group's profile (RndvPpPr) that is due, each with its methods; and the saving of a new
    ''' parameter (RndvScPa) with the specifications its profile gives it.
    ''' </summary>
    Partial Public Class SampleParameters
        Inherits SavableBusinessObject(Of ParameterStubBase, ParameterStub, ParameterFullDTO)
        Implements ISampleParameters

        ''' <summary>
        ''' The profile's parameters in their sequence, those whose assignment frequency is due in the
        ''' context handed in by SetContextResolver; NR_MEASUR stubs of each.
        ''' </summary>
        Friend Function InitParameterGroupDetails(aParameterGroup As ParameterStubBase, aModifyFlag As ModifyFlag) As ICollection(Of ParameterStub)
            ' Positions come from this list's running count, so they are zero-based and continue
            ' across every parameter and every measurement of the group.
            Dim lResult As New List(Of ParameterStub)
            ' The profile rows must match the group on profile, profile version, context and all
            ' five context keys. The Value calls need the group and profile version to be set.
            ' Sorting by SEQ keeps the stubs in profile order.
            Dim lProfileParameters = Session.Context.RndvPpPr.Where(Function(x) x.PP = aParameterGroup.ParameterGroup.Value AndAlso x.VERSION = aParameterGroup.ParameterProfileVersion.Value AndAlso
                                                                        x.CONTEXT = aParameterGroup.Context AndAlso x.CONTEXT_KEY1 = aParameterGroup.ContextKey1 AndAlso x.CONTEXT_KEY2 = aParameterGroup.ContextKey2 AndAlso
                                                                        x.CONTEXT_KEY3 = aParameterGroup.ContextKey3 AndAlso x.CONTEXT_KEY4 = aParameterGroup.ContextKey4 AndAlso x.CONTEXT_KEY5 = aParameterGroup.ContextKey5).
                OrderBy(Function(x) x.SEQ).ToList()
            For Each lProfileParameter In lProfileParameters
                ' A profile parameter that is not due for a sample at the group's reference date
                ' is skipped whole, so it takes no positions.
                If Not AssignmentFrequencyProp.GetAssignmentResult(lProfileParameter, ObjectType.Sample, aParameterGroup.ReferenceDate, GetContextResolver(), True) Then
                    Continue For
                End If
                ' Math.Max makes at least one pass. NR_MEASUR of 0 or below gives one stub, and 3
                ' gives three. CInt rounds half to even, so 2.5 gives two.
                For lMeasurement = 1 To Math.Max(1, CInt(lProfileParameter.NR_MEASUR))
                    ' InitParameter returns a one-element sequence, so this inner loop runs once
                    ' per measurement. Each pass builds a fresh stub, so repeated measurements are
                    ' separate objects with the same keys.
                    For Each lParameter In InitParameter(aParameterGroup, lProfileParameter.PR, lProfileParameter.PR_VERSION, lProfileParameter.SEQ)
                        ' The profile's unit, format and delay win over those of the definition.
                        lParameter.Unit = If(String.IsNullOrEmpty(lProfileParameter.UNIT), lParameter.Unit, lProfileParameter.UNIT)
                        ' Format follows the same rule as unit: an empty or null profile value
                        ' keeps the definition's value.
                        lParameter.Format = If(String.IsNullOrEmpty(lProfileParameter.FORMAT), lParameter.Format, lProfileParameter.FORMAT)
                        ' Delay, unlike unit and format, is always taken from the profile, even
                        ' when the profile has none.
                        lParameter.Delay = lProfileParameter.DELAY
                        ' The flag is set before the methods are built, so InitParameterDetails
                        ' receives a stub that already carries it.
                        lParameter.ModifyFlag = aModifyFlag
                        ' The methods are built last, after the profile overrides are in place on
                        ' the stub.
                        lParameter.Methods = Methods.InitParameterDetails(lParameter, aModifyFlag)
                        ' The position is read before the Add. For two due parameters with two
                        ' measurements each, this gives positions 0, 1, 2 and 3.
                        lParameter.Position = lResult.Count
                        lResult.Add(lParameter)
                    Next
                Next
            Next
            ' The list is empty when no profile row matches or no parameter is due.
            Return lResult
        End Function

        ''' <summary>
        ''' A new stub of parameter definition aParameterDefinition (its active version when no
        ''' version is given) under the group of aParameterGroup: the definition's values, the group's
        ''' keys, context and reference date, assigned now by the session user.
        ''' </summary>
        Friend Function InitParameter(aParameterGroup As ParameterStubBase, aParameterDefinition As Decimal?, aParameterDefinitionVersion As Decimal?, aSequence As Decimal?) As IEnumerable(Of ParameterStub)
            ' A missing version is passed as 0 to the active-version lookup. The Value call
            ' requires a definition id.
            Dim lVersion = VersionValidator.GetActiveVersion(Of RndvPr)(aParameterDefinition.Value, If(aParameterDefinitionVersion, 0D))
            ' The definition is read at the resolved version, not at the version that was
            ' requested.
            Dim lDefinition = Session.Context.RndvPr.FindFast(Session.Context, aParameterDefinition, lVersion)
            If lDefinition Is Nothing Then
                ' The message shows the id and version the caller asked for, so a null version
                ' appears as it was given.
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterDefinitionDescNotFound"), aParameterDefinition, aParameterDefinitionVersion))
            End If
            ' The definition is mapped over the initialised stub, and the group's values are set
            ' afterwards. Whatever the mapper writes to those properties is therefore overwritten
            ' by the group.
            Dim lParameter = GetInitialisedParameterStub()
            CustomMapper.Map(lDefinition, lParameter)
            lParameter.SampleId = aParameterGroup.SampleId
            lParameter.ParameterGroup = aParameterGroup.ParameterGroup
            lParameter.ParameterGroupNode = aParameterGroup.ParameterGroupNode
            lParameter.ParameterProfileVersion = aParameterGroup.ParameterProfileVersion
            lParameter.Context = aParameterGroup.Context
            lParameter.ContextKey1 = aParameterGroup.ContextKey1
            lParameter.ContextKey2 = aParameterGroup.ContextKey2
            lParameter.ContextKey3 = aParameterGroup.ContextKey3
            lParameter.ContextKey4 = aParameterGroup.ContextKey4
            lParameter.ContextKey5 = aParameterGroup.ContextKey5
            lParameter.ReferenceDate = aParameterGroup.ReferenceDate
            lParameter.RequestId = aParameterGroup.RequestId
            lParameter.Template = aParameterGroup.Template
            lParameter.TemplateVersion = aParameterGroup.TemplateVersion
            ' The parameter key comes from the definition row found above.
            lParameter.Parameter = lDefinition.PR
            ' The stored version is the resolved one, so a request without a version still records
            ' a concrete version.
            lParameter.ParameterDefinitionVersion = lVersion
            lParameter.Sequence = aSequence
            lParameter.MinimumNumberOfResults = lDefinition.MIN_NR_RESULTS
            lParameter.AllowAnyMethod = lDefinition.ALLOW_ANY_MT
            ' A single-element array, which satisfies the IEnumerable contract that
            ' InitParameterGroupDetails loops over.
            Return {lParameter}
        End Function

        ''' <summary>
        ''' A parameter of a test plan (a parameter definition of a profile, 011's AssignObjectEventHandler)
        ''' as a new stub under the sample's group of that profile: the item's group node, else the group
        ''' of the profile and context last added. Added by hand when the item is, unless its profile
        ''' comes from the project.
        ''' </summary>
        Public Function MapTestPlanItemToStub(aRndvSc As SampleSequenceRecord, aTestPlanItem As Global.RnD.Common.Interfaces.ITestPlanItem, aProfileState As ThreeState, aUserId As Decimal?) As ParameterStub
            ' The item must carry a profile id. A missing context counts as 0.
            Dim lPp = aTestPlanItem.ParameterProfileId.Value, lContext = If(aTestPlanItem.Context, 0D)
            ' With a group node on the item, only the node is matched. Without one, the context
            ' and all five keys must match, and a null group context equals 0.
            Dim lGroups As Func(Of RndvScPg, Boolean) = Function(x) x.SC = aRndvSc.SC AndAlso x.PG = lPp AndAlso If(aTestPlanItem.ParameterGroupNode.HasValue, x.PGNODE = aTestPlanItem.ParameterGroupNode.Value,
                If(x.CONTEXT, 0D) = lContext AndAlso x.CONTEXT_KEY1 = aTestPlanItem.ContextKey1 AndAlso x.CONTEXT_KEY2 = aTestPlanItem.ContextKey2 AndAlso x.CONTEXT_KEY3 = aTestPlanItem.ContextKey3 AndAlso
                x.CONTEXT_KEY4 = aTestPlanItem.ContextKey4 AndAlso x.CONTEXT_KEY5 = aTestPlanItem.ContextKey5)
            ' Groups tracked in the context, including unsaved ones, are joined with the stored
            ' groups of this sample and profile. The predicate is applied in memory. The highest
            ' node wins, so if nodes 1 and 2 both match, node 2 is used.
            Dim lGroup = Session.Context.RndvScPg.Local.Where(lGroups).Concat(Session.Context.RndvScPg.Where(Function(x) x.SC = aRndvSc.SC AndAlso x.PG = lPp).AsEnumerable().Where(lGroups)).
                OrderByDescending(Function(x) x.PGNODE).FirstOrDefault()
            If lGroup Is Nothing Then
                ' No matching group, tracked or stored, means the parameter cannot be placed. The
                ' message names the profile.
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterGroupNotFound"), lPp))
            End If
            ' The group stub takes its reference date from the sample's sampling date and its
            ' template from the sample. No request id is set.
            Dim lGroupStub As New ParameterStubBase With {
                .SampleId = aRndvSc.SC, .ParameterGroup = lGroup.PG, .ParameterGroupNode = lGroup.PGNODE, .ParameterProfileVersion = lGroup.PP_VERSION,
                .Context = lGroup.CONTEXT, .ContextKey1 = lGroup.CONTEXT_KEY1, .ContextKey2 = lGroup.CONTEXT_KEY2, .ContextKey3 = lGroup.CONTEXT_KEY3,
                .ContextKey4 = lGroup.CONTEXT_KEY4, .ContextKey5 = lGroup.CONTEXT_KEY5, .ReferenceDate = aRndvSc.SAMPLING_DATE,
                .Template = aRndvSc.ST, .TemplateVersion = aRndvSc.ST_VERSION}
            ' Single relies on InitParameter yielding exactly one stub.
            Dim lStub = InitParameter(lGroupStub, aTestPlanItem.ParameterDefinitionId, aTestPlanItem.Version, aTestPlanItem.ParameterDefinitionSeq).Single()
            lStub.ModifyFlag = ModifyFlag.Insert
            ' A missing position on the item becomes 0.
            lStub.Position = CInt(If(aTestPlanItem.ParameterDefinitionPosition, 0D))
            ' Without a user id, the AssignedBy value already on the stub is kept.
            lStub.AssignedBy = If(aUserId.HasValue, aUserId, lStub.AssignedBy)
            ' Only a profile not taken from the project, together with an assignment state of Yes,
            ' gives True. Every other combination gives False.
            lStub.ManuallyAdded = If(aProfileState <> ThreeState.FromProject AndAlso aTestPlanItem.AssignmentState = ThreeState.Yes, NullableBool.True, NullableBool.False)
            ' A transient row carrying only the group key is passed, which is enough for the check
            ' of the parent group.
            lStub.ParentModifyable = IsParentModifiable(New RndvScPa With {.SC = lGroup.SC, .PG = lGroup.PG, .PGNODE = lGroup.PGNODE})
            Return lStub
        End Function

        ''' <summary>
        ''' Stores a new parameter of the sample (its node number is set by the save) and logs it.
        ''' </summary>
        Private Function AddParameter(aParameter As ParameterStub, aEvent As EventType) As ParameterFullDTO
            ' The duplicate check uses the full five-part key, the same key the new row will use.
            Dim lExisting = Session.Context.RndvScPa.FindFast(Session.Context, aParameter.SampleId, aParameter.ParameterGroup, aParameter.ParameterGroupNode, aParameter.Parameter, aParameter.ParameterNode)
            If lExisting IsNot Nothing Then
                ' The message shows the short description of the row that is already stored.
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterExists"), lExisting.SHORT_DESC))
            End If
            ' Group, group node, parameter and parameter node must all have values, or the Value
            ' calls throw. A null delay is stored as 0. The new row starts inactive, with
            ' modification not allowed, and its WHAT holds the event description.
            Dim lRndvScPa As New RndvScPa With {
                .SC = aParameter.SampleId,
                .PG = aParameter.ParameterGroup.Value,
                .PGNODE = aParameter.ParameterGroupNode.Value,
                .PA = aParameter.Parameter.Value,
                .PANODE = aParameter.ParameterNode.Value,
                .PR_VERSION = aParameter.ParameterDefinitionVersion,
                .SHORT_DESC = aParameter.ShortDescription,
                .DESCRIPTION = aParameter.Description,
                .VALUE_F = aParameter.ValueF,
                .VALUE_S = aParameter.ValueS,
                .UNIT = aParameter.Unit,
                .FORMAT = aParameter.Format,
                .EXEC_START_DATE = aParameter.ExecutionStartDate,
                .EXEC_END_DATE = aParameter.ExecutionEndDate,
                .EXECUTOR = aParameter.Executor,
                .PLANNED_EXECUTOR = aParameter.PlannedExecutor,
                .MANUALLY_ENTERED = aParameter.ManuallyEntered,
                .MANUALLY_ADDED = aParameter.ManuallyAdded,
                .ASSIGN_DATE = aParameter.AssignDate,
                .ASSIGNED_BY = aParameter.AssignedBy,
                .DELAY = If(aParameter.Delay, 0D),
                .DELAY_UNIT = aParameter.DelayUnit,
                .CONFIRM_UID = aParameter.ConfirmUid,
                .ALLOW_ANY_ME = aParameter.AllowAnyMethod,
                .CALC_METHOD = aParameter.CalculationMethod,
                .CALC_CF = aParameter.CalcCf,
                .ALARM_ORDER = aParameter.AlarmOrder,
                .LOG_EXCEPTIONS = aParameter.LogExceptions,
                .REANALYSIS = aParameter.Reanalysis,
                .PA_CLASS = aParameter.ParameterClass,
                .TD_INFO = aParameter.TD_INFO,
                .TD_INFO_UNIT = aParameter.TD_INFO_UNIT,
                .LOG_HS = aParameter.LogHistory,
                .LC = aParameter.LifeCycle,
                .LC_VERSION = aParameter.LifeCycleVersion,
                .SS = aParameter.Status,
                .ACTIVE = NullableBool.False,
                .ALLOW_MODIFY = AllowModify.No,
                .WHAT = EnumExtensions.GetDescription(aEvent)}
            ' The row is added to the context here and is written to the database only when the
            ' context is saved.
            Session.Context.RndvScPa.AddFast(Session.Context, lRndvScPa)
            ' The event carries the profile version and the stored definition version as extra key
            ' values.
            InsertEvent(lRndvScPa, aEvent, New CustomKeyValuePair(Of String, Object)("PP_VERSION", aParameter.ParameterProfileVersion), New CustomKeyValuePair(Of String, Object)("PR_VERSION", lRndvScPa.PR_VERSION))
            ' The DTO is mapped from the new entity, so it reflects what was stored rather than
            ' the incoming stub.
            Dim lResult = CustomMapper.RndvScPa_FullDtoCompiled(lRndvScPa)
            ' The entity has no position, so the stub's position is copied over to keep the
            ' caller's ordering.
            lResult.Position = aParameter.Position
            Return lResult
        End Function

        ''' <summary>
        ''' The A, B and C specifications the profile gives the parameter (RndvPpSpa/Spb/Spc of its
        ''' profile, context, definition and sequence) become the parameter's own (RndvScPaSpa/Spb/Spc).
        ''' </summary>
        Private Sub InitParameterSpecs(aParameter As ParameterStub)
            ' The same ten-field key is used for all three specification lookups below.
            Dim lPp = aParameter.ParameterGroup, lVersion = aParameter.ParameterProfileVersion, lContext = aParameter.Context
            Dim lKey1 = aParameter.ContextKey1, lKey2 = aParameter.ContextKey2, lKey3 = aParameter.ContextKey3, lKey4 = aParameter.ContextKey4, lKey5 = aParameter.ContextKey5
            Dim lPr = aParameter.Parameter, lSeq = aParameter.Sequence
            ' Only the first matching A row is copied. With no match, the parameter gets no A
            ' specification.
            Dim lSpa = Session.Context.RndvPpSpa.FirstOrDefault(Function(x) x.PP = lPp AndAlso x.VERSION = lVersion AndAlso x.CONTEXT = lContext AndAlso x.CONTEXT_KEY1 = lKey1 AndAlso x.CONTEXT_KEY2 = lKey2 AndAlso
                                                                    x.CONTEXT_KEY3 = lKey3 AndAlso x.CONTEXT_KEY4 = lKey4 AndAlso x.CONTEXT_KEY5 = lKey5 AndAlso x.PR = lPr AndAlso x.SEQ = lSeq)
            If lSpa IsNot Nothing Then
                ' The new row takes the parameter's five-part key plus the profile's limits,
                ' specs, deviations and target. The group node and parameter node must have
                ' values.
                Session.Context.RndvScPaSpa.AddFast(Session.Context, New RndvScPaSpa With {
                    .SC = aParameter.SampleId, .PG = lPp.Value, .PGNODE = aParameter.ParameterGroupNode.Value, .PA = lPr.Value, .PANODE = aParameter.ParameterNode.Value,
                    .LOW_LIMIT = lSpa.LOW_LIMIT, .HIGH_LIMIT = lSpa.HIGH_LIMIT, .LOW_SPEC = lSpa.LOW_SPEC, .HIGH_SPEC = lSpa.HIGH_SPEC, .LOW_DEV = lSpa.LOW_DEV,
                    .REL_LOW_DEV = lSpa.REL_LOW_DEV, .TARGET = lSpa.TARGET, .HIGH_DEV = lSpa.HIGH_DEV, .REL_HIGH_DEV = lSpa.REL_HIGH_DEV})
            End If
            ' The B specification follows the same rule as A: at most one row is copied, and none
            ' when nothing matches.
            Dim lSpb = Session.Context.RndvPpSpb.FirstOrDefault(Function(x) x.PP = lPp AndAlso x.VERSION = lVersion AndAlso x.CONTEXT = lContext AndAlso x.CONTEXT_KEY1 = lKey1 AndAlso x.CONTEXT_KEY2 = lKey2 AndAlso
                                                                    x.CONTEXT_KEY3 = lKey3 AndAlso x.CONTEXT_KEY4 = lKey4 AndAlso x.CONTEXT_KEY5 = lKey5 AndAlso x.PR = lPr AndAlso x.SEQ = lSeq)
            If lSpb IsNot Nothing Then
                Session.Context.RndvScPaSpb.AddFast(Session.Context, New RndvScPaSpb With {
                    .SC = aParameter.SampleId, .PG = lPp.Value, .PGNODE = aParameter.ParameterGroupNode.Value, .PA = lPr.Value, .PANODE = aParameter.ParameterNode.Value,
                    .LOW_LIMIT = lSpb.LOW_LIMIT, .HIGH_LIMIT = lSpb.HIGH_LIMIT, .LOW_SPEC = lSpb.LOW_SPEC, .HIGH_SPEC = lSpb.HIGH_SPEC, .LOW_DEV = lSpb.LOW_DEV,
                    .REL_LOW_DEV = lSpb.REL_LOW_DEV, .TARGET = lSpb.TARGET, .HIGH_DEV = lSpb.HIGH_DEV, .REL_HIGH_DEV = lSpb.REL_HIGH_DEV})
            End If
            ' The C specification follows the same rule as A and B.
            Dim lSpc = Session.Context.RndvPpSpc.FirstOrDefault(Function(x) x.PP = lPp AndAlso x.VERSION = lVersion AndAlso x.CONTEXT = lContext AndAlso x.CONTEXT_KEY1 = lKey1 AndAlso x.CONTEXT_KEY2 = lKey2 AndAlso
                                                                    x.CONTEXT_KEY3 = lKey3 AndAlso x.CONTEXT_KEY4 = lKey4 AndAlso x.CONTEXT_KEY5 = lKey5 AndAlso x.PR = lPr AndAlso x.SEQ = lSeq)
            If lSpc IsNot Nothing Then
                Session.Context.RndvScPaSpc.AddFast(Session.Context, New RndvScPaSpc With {
                    .SC = aParameter.SampleId, .PG = lPp.Value, .PGNODE = aParameter.ParameterGroupNode.Value, .PA = lPr.Value, .PANODE = aParameter.ParameterNode.Value,
                    .LOW_LIMIT = lSpc.LOW_LIMIT, .HIGH_LIMIT = lSpc.HIGH_LIMIT, .LOW_SPEC = lSpc.LOW_SPEC, .HIGH_SPEC = lSpc.HIGH_SPEC, .LOW_DEV = lSpc.LOW_DEV,
                    .REL_LOW_DEV = lSpc.REL_LOW_DEV, .TARGET = lSpc.TARGET, .HIGH_DEV = lSpc.HIGH_DEV, .REL_HIGH_DEV = lSpc.REL_HIGH_DEV})
            End If
        End Sub

        ''' <summary>
        ''' A document of the parameter's results (its type is the results document type).
        ''' </summary>
        Private Function IsDocumentTypeMatch(aDocument As ParameterDocumentDTO) As Boolean
            ' A missing document, inner document or type gives False, without throwing. The
            ' description is compared without regard to case.
            Return aDocument?.Document?.DocumentType IsNot Nothing AndAlso
                String.Equals(aDocument.Document.DocumentType.Description, mDocumenTypeResults, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' An entity added in this context and not saved yet.
        ''' </summary>
        Private Function IsAdded(aEntity As Object) As Boolean
            ' Entities that are unchanged, modified, deleted or detached all return False.
            Return Session.Context.Entry(aEntity).State = System.Data.Entity.EntityState.Added
        End Function

    End Class

End Namespace
