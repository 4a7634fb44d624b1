Imports System.Linq.Expressions
Imports efm = RnD.Model.EF
Imports bli = RnD.BusinessLayer.Interfaces

Namespace Common

    ''' <summary>
    ''' Maps 008 entities, 017 DTOs and the business layer's objects onto each other, property by
    ''' property, where a member of the one stands for the same column as a member of the other. Map
    ''' copies into an existing target (a new one when the target is Nothing) and returns it; the
    ''' expressions are member initialisers only, so LINQ to Entities can translate them, and their
    ''' Compiled forms map in memory.
    ''' </summary>
    Partial Public Class CustomMapper

        Public Shared ReadOnly RndvAu_Dto As Expression(Of Func(Of efm.RndvAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.VERSION,
                .Value = aEntity.VALUE,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsSingleValued = aEntity.SINGLE_VALUED,
                .RunMode = aEntity.RUN_MODE,
                .Service = aEntity.SERVICE,
                .CfValue = aEntity.CF_VALUE,
                .DefaultValue = aEntity.DEFAULT_VALUE,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LogHistory = aEntity.LOG_HS,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .ValueListType = aEntity.VALUE_LIST_TP,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .LastComment = aEntity.LAST_COMMENT,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndvRq_FullDto As Expression(Of Func(Of efm.RndvRq, bli.Model.RequestFullDTO)) =
            Function(aEntity) New bli.Model.RequestFullDTO With {
                .ID = aEntity.RQ,
                .ShortDescription = aEntity.SHORT_DESC,
                .CONTEXT = aEntity.CONTEXT,
                .Description = aEntity.DESCRIPTION,
                .CreationDate = aEntity.CREATION_DATE,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .SamplingDate = aEntity.SAMPLING_DATE,
                .CreatedBy = aEntity.CREATED_BY,
                .RequestClass = aEntity.RQ_CLASS,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .DueDate = aEntity.DUE_DATE,
                .Date1 = aEntity.DATE1,
                .Date2 = aEntity.DATE2,
                .Date3 = aEntity.DATE3,
                .Date4 = aEntity.DATE4,
                .Date5 = aEntity.DATE5,
                .AllowAnySampleType = aEntity.ALLOW_ANY_ST,
                .AllowNewSample = aEntity.ALLOW_NEW_SC,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .HasFormulaWorkbench = aEntity.HAS_FORMULAWORKBENCH,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LogHistory = aEntity.LOG_HS,
                .Priority = aEntity.PRIORITY,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .LastComment = aEntity.LAST_COMMENT,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvRq_FullDtoCompiled As Func(Of efm.RndvRq, bli.Model.RequestFullDTO) = RndvRq_FullDto.Compile()

        Public Shared ReadOnly RndvSc_FullDto As Expression(Of Func(Of efm.RndvSc, bli.Model.SampleFullDTO)) =
            Function(aEntity) New bli.Model.SampleFullDTO With {
                .ID = aEntity.SC,
                .Description = aEntity.DESCRIPTION,
                .CreationDate = aEntity.CREATION_DATE,
                .ShelfLifeValue = aEntity.SHELF_LIFE_VAL,
                .ShelfLifeUnit = aEntity.SHELF_LIFE_UNIT,
                .SamplingDate = aEntity.SAMPLING_DATE,
                .CreatedBy = aEntity.CREATED_BY,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .Priority = aEntity.PRIORITY,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .AllowAnyParameterProfile = aEntity.ALLOW_ANY_PP,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .SampleClass = aEntity.SC_CLASS,
                .Date1 = aEntity.DATE1,
                .Date2 = aEntity.DATE2,
                .Date3 = aEntity.DATE3,
                .Date4 = aEntity.DATE4,
                .Date5 = aEntity.DATE5,
                .LogHistory = aEntity.LOG_HS,
                .LastComment = aEntity.LAST_COMMENT,
                .IsIntervention = aEntity.IS_INTERVENTION,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvSc_FullDtoCompiled As Func(Of efm.RndvSc, bli.Model.SampleFullDTO) = RndvSc_FullDto.Compile()

        Public Shared ReadOnly RndvChDpPa_FullDto As Expression(Of Func(Of efm.RndvChDpPa, bli.Model.ChartDataPointParameterDTO)) =
            Function(aEntity) New bli.Model.ChartDataPointParameterDTO With {
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE,
                .Sample = aEntity.SC,
                .Chart = aEntity.CH,
                .DatapointSequence = aEntity.DATAPOINT_SEQ,
                .MeasurementSequence = aEntity.MEASURE_SEQ,
                .XValueF = aEntity.X_VALUE_F,
                .XValueS = aEntity.X_VALUE_S,
                .XValueD = aEntity.X_VALUE_D,
                .DataPointValueF = aEntity.DATAPOINT_VALUE_F,
                .DataPointValueS = aEntity.DATAPOINT_VALUE_S,
                .DataPointLabel = aEntity.DATAPOINT_LABEL,
                .DataPointMarker = aEntity.DATAPOINT_MARKER,
                .ZValueF = aEntity.Z_VALUE_F,
                .ZValueS = aEntity.Z_VALUE_S,
                .DataPointRange = aEntity.DATAPOINT_RANGE,
                .Spec1 = aEntity.SPEC1,
                .Spec2 = aEntity.SPEC2,
                .Spec3 = aEntity.SPEC3,
                .Spec4 = aEntity.SPEC4,
                .Spec5 = aEntity.SPEC5,
                .Spec6 = aEntity.SPEC6,
                .Spec7 = aEntity.SPEC7,
                .Spec8 = aEntity.SPEC8,
                .Spec9 = aEntity.SPEC9,
                .Spec10 = aEntity.SPEC10,
                .Spec11 = aEntity.SPEC11,
                .Spec12 = aEntity.SPEC12,
                .Spec13 = aEntity.SPEC13,
                .Spec14 = aEntity.SPEC14,
                .Spec15 = aEntity.SPEC15,
                .Rule1Violated = aEntity.RULE1_VIOLATED,
                .Rule2Violated = aEntity.RULE2_VIOLATED,
                .Rule3Violated = aEntity.RULE3_VIOLATED,
                .Rule4Violated = aEntity.RULE4_VIOLATED,
                .Rule5Violated = aEntity.RULE5_VIOLATED,
                .Rule6Violated = aEntity.RULE6_VIOLATED,
                .Rule7Violated = aEntity.RULE7_VIOLATED,
                .Active = aEntity.ACTIVE,
                .SqcMin = aEntity.SQC_MIN,
                .SqcMax = aEntity.SQC_MAX}

        Public Shared ReadOnly RndvCh_FullDto As Expression(Of Func(Of efm.RndvCh, bli.Model.ChartFullDTO)) =
            Function(aEntity) New bli.Model.ChartFullDTO With {
                .ID = aEntity.CH,
                .ShortDescription = aEntity.SHORT_DESC,
                .ChartTypeId = aEntity.CY,
                .ChartTypeVersion = aEntity.CY_VERSION,
                .Context = aEntity.CONTEXT,
                .ContextKey1 = aEntity.CONTEXT_KEY1,
                .ContextKey2 = aEntity.CONTEXT_KEY2,
                .ContextKey3 = aEntity.CONTEXT_KEY3,
                .ContextKey4 = aEntity.CONTEXT_KEY4,
                .ContextKey5 = aEntity.CONTEXT_KEY5,
                .ObjectShortDescription = aEntity.OBJ_SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .ChartTitle = aEntity.CHART_TITLE,
                .XAxisTitle = aEntity.X_AXIS_TITLE,
                .YAxisTitle = aEntity.Y_AXIS_TITLE,
                .YAxisUnit = aEntity.Y_AXIS_UNIT,
                .SortByX = aEntity.SORT_BY_X,
                .CreationDate = aEntity.CREATION_DATE,
                .DatapointCount = aEntity.DATAPOINT_CNT,
                .DatapointUnit = aEntity.DATAPOINT_UNIT,
                .XrMeasurements = aEntity.XR_MEASUREMENTS,
                .XrMaxCharts = aEntity.XR_MAX_CHARTS,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .AssignmentCustomFunction = aEntity.ASSIGN_CF,
                .ValidationCustomFunction = aEntity.VALID_CF,
                .VisualizationCustomFunction = aEntity.VISUAL_CF,
                .ValidSqcRule1 = aEntity.VALID_SQC_RULE1,
                .ValidSqcRule2 = aEntity.VALID_SQC_RULE2,
                .ValidSqcRule3 = aEntity.VALID_SQC_RULE3,
                .ValidSqcRule4 = aEntity.VALID_SQC_RULE4,
                .ValidSqcRule5 = aEntity.VALID_SQC_RULE5,
                .ValidSqcRule6 = aEntity.VALID_SQC_RULE6,
                .ValidSqcRule7 = aEntity.VALID_SQC_RULE7,
                .XrSerieSequence = If(aEntity.XR_SERIE_SEQ, CType(Nothing, Decimal)),
                .LastComment = aEntity.LAST_COMMENT,
                .ChartClass = aEntity.CH_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .SqcMin = aEntity.SQC_MIN,
                .SqcMax = aEntity.SQC_MAX,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvCy_FullDto As Expression(Of Func(Of efm.RndvCy, bli.Model.ChartTypeFullDTO)) =
            Function(aEntity) New bli.Model.ChartTypeFullDTO With {
                .ID = aEntity.CY,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ChartTitle = aEntity.CHART_TITLE,
                .XAxisTitle = aEntity.X_AXIS_TITLE,
                .YAxisTitle = aEntity.Y_AXIS_TITLE,
                .YAxisUnit = aEntity.Y_AXIS_UNIT,
                .XLabel = aEntity.X_LABEL,
                .SortByX = aEntity.SORT_BY_X,
                .DatapointCount = aEntity.DATAPOINT_CNT,
                .DatapointUnit = aEntity.DATAPOINT_UNIT,
                .XrMeasurements = aEntity.XR_MEASUREMENTS,
                .XrMaxCharts = aEntity.XR_MAX_CHARTS,
                .AssignmentCustomFunction = aEntity.ASSIGN_CF,
                .ValidationCustomFunction = aEntity.VALID_CF,
                .VisualizationCustomFunction = aEntity.VISUAL_CF,
                .ValidSqcRule1 = aEntity.VALID_SQC_RULE1,
                .ValidSqcRule2 = aEntity.VALID_SQC_RULE2,
                .ValidSqcRule3 = aEntity.VALID_SQC_RULE3,
                .ValidSqcRule4 = aEntity.VALID_SQC_RULE4,
                .ValidSqcRule5 = aEntity.VALID_SQC_RULE5,
                .ValidSqcRule6 = aEntity.VALID_SQC_RULE6,
                .ValidSqcRule7 = aEntity.VALID_SQC_RULE7,
                .ChartLifeCycleID = aEntity.CH_LC,
                .ChartLifeCycleVersion = aEntity.CH_LC_VERSION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LastComment = aEntity.LAST_COMMENT,
                .ChartTypeClass = aEntity.CY_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvCy_FullDtoCompiled As Func(Of efm.RndvCy, bli.Model.ChartTypeFullDTO) = RndvCy_FullDto.Compile()

        Public Shared ReadOnly RndvCyStyle_Dto As Expression(Of Func(Of efm.RndvCyStyle, bli.Model.StyleDto)) =
            Function(aEntity) New bli.Model.StyleDto With {
                .PropertyName = aEntity.PROP_NAME,
                .PropertyValue = aEntity.PROP_VALUE,
                .Sequence = aEntity.SEQ}

        Public Shared ReadOnly RndvCy_Dto As Expression(Of Func(Of efm.RndvCy, bli.Model.ChartTypeHeaderDTO)) =
            Function(aEntity) New bli.Model.ChartTypeHeaderDTO With {
                .ID = aEntity.CY,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ChartTitle = aEntity.CHART_TITLE,
                .XAxisTitle = aEntity.X_AXIS_TITLE,
                .YAxisTitle = aEntity.Y_AXIS_TITLE,
                .YAxisUnit = aEntity.Y_AXIS_UNIT,
                .XLabel = aEntity.X_LABEL,
                .SortByX = aEntity.SORT_BY_X,
                .DatapointCount = aEntity.DATAPOINT_CNT,
                .DatapointUnit = aEntity.DATAPOINT_UNIT,
                .XrMeasurements = aEntity.XR_MEASUREMENTS,
                .XrMaxCharts = aEntity.XR_MAX_CHARTS,
                .AssignmentCustomFunction = aEntity.ASSIGN_CF,
                .ValidationCustomFunction = aEntity.VALID_CF,
                .VisualizationCustomFunction = aEntity.VISUAL_CF,
                .ValidSqcRule1 = aEntity.VALID_SQC_RULE1,
                .ValidSqcRule2 = aEntity.VALID_SQC_RULE2,
                .ValidSqcRule3 = aEntity.VALID_SQC_RULE3,
                .ValidSqcRule4 = aEntity.VALID_SQC_RULE4,
                .ValidSqcRule5 = aEntity.VALID_SQC_RULE5,
                .ValidSqcRule6 = aEntity.VALID_SQC_RULE6,
                .ValidSqcRule7 = aEntity.VALID_SQC_RULE7,
                .ChartLifeCycleID = aEntity.CH_LC,
                .ChartLifeCycleVersion = aEntity.CH_LC_VERSION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LastComment = aEntity.LAST_COMMENT,
                .ChartTypeClass = aEntity.CY_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvCm_Dto As Expression(Of Func(Of efm.RndvCm, bli.Model.CompetenceFullDTO)) =
            Function(aEntity) New bli.Model.CompetenceFullDTO With {
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .ID = aEntity.CM,
                .LogHistory = aEntity.LOG_HS}

        Public Shared ReadOnly RndvCs_Dto As Expression(Of Func(Of efm.RndvCs, bli.Model.ConditionSetHeaderDTO)) =
            Function(aEntity) New bli.Model.ConditionSetHeaderDTO With {
                .ID = aEntity.CS,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION}

        Private Shared ReadOnly RndvContext_Dto As Expression(Of Func(Of efm.RndvContext, bli.Model.ContextDTO)) =
            Function(aEntity) New bli.Model.ContextDTO With {
                .Context = aEntity.CONTEXT,
                .Description = aEntity.DESCRIPTION,
                .FilterType = aEntity.FILTER_TYPE,
                .CustomFunction = aEntity.CF,
                .Active = aEntity.ACTIVE,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvContext_DtoCompiled As Func(Of efm.RndvContext, bli.Model.ContextDTO) = RndvContext_Dto.Compile()

        Private Shared ReadOnly RndvContextDetails_Dto As Expression(Of Func(Of efm.RndvContextDetails, bli.Model.ContextKeyDTO)) =
            Function(aEntity) New bli.Model.ContextKeyDTO With {
                .Context = aEntity.CONTEXT,
                .Sequence = aEntity.SEQ,
                .Description = aEntity.DESCRIPTION}
        Public Shared ReadOnly RndvContextDetails_DtoCompiled As Func(Of efm.RndvContextDetails, bli.Model.ContextKeyDTO) = RndvContextDetails_Dto.Compile()

        Public Shared ReadOnly RndvLang_FullDto As Expression(Of Func(Of efm.RndvLang, bli.Model.DataLanguageDTO)) =
            Function(aEntity) New bli.Model.DataLanguageDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION}

        Public Shared ReadOnly RndvDc_HeaderDto As Expression(Of Func(Of efm.RndvDc, bli.Model.DocumentHeaderDTO)) =
            Function(aEntity) New bli.Model.DocumentHeaderDTO With {
                .ID = aEntity.DC,
                .Version = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Name = aEntity.NAME,
                .Description = aEntity.DESCRIPTION,
                .CreationDate = aEntity.CREATION_DATE,
                .CreatedBy = aEntity.CREATED_BY,
                .LastModified = aEntity.LAST_MODIFIED,
                .ToolTip = aEntity.TOOLTIP,
                .Url = aEntity.URL,
                .LastCheckoutBy = aEntity.LAST_CHECKOUT_BY,
                .LastCheckoutUrl = aEntity.LAST_CHECKOUT_URL,
                .CheckedOut = aEntity.CHECKED_OUT,
                .LastComment = aEntity.LAST_COMMENT,
                .DocumentClass = aEntity.DC_CLASS,
                .DocumentTypeId = aEntity.DC_TP,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LogHistory = aEntity.LOG_HS,
                .ShortDescription = aEntity.SHORT_DESC,
                .DataHash = aEntity.DATA_HASH,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS}

        Public Shared ReadOnly RndvDc_Dto As Expression(Of Func(Of efm.RndvDc, bli.Model.DocumentDTO)) =
            Function(aEntity) New bli.Model.DocumentDTO With {
                .Data = aEntity.DATA,
                .ID = aEntity.DC,
                .Version = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Name = aEntity.NAME,
                .Description = aEntity.DESCRIPTION,
                .CreationDate = aEntity.CREATION_DATE,
                .CreatedBy = aEntity.CREATED_BY,
                .LastModified = aEntity.LAST_MODIFIED,
                .ToolTip = aEntity.TOOLTIP,
                .Url = aEntity.URL,
                .LastCheckoutBy = aEntity.LAST_CHECKOUT_BY,
                .LastCheckoutUrl = aEntity.LAST_CHECKOUT_URL,
                .CheckedOut = aEntity.CHECKED_OUT,
                .LastComment = aEntity.LAST_COMMENT,
                .DocumentClass = aEntity.DC_CLASS,
                .DocumentTypeId = aEntity.DC_TP,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LogHistory = aEntity.LOG_HS,
                .ShortDescription = aEntity.SHORT_DESC,
                .DataHash = aEntity.DATA_HASH,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS}

        Public Shared ReadOnly RndvFa_Dto As Expression(Of Func(Of efm.RndvFa, bli.Model.FunctionalAccessRightDTO)) =
            Function(aEntity) New bli.Model.FunctionalAccessRightDTO With {
                .Application = aEntity.APPLIC,
                .Description = aEntity.DESCRIPTION,
                .Feature = aEntity.FEATURE,
                .FeatureDescription = aEntity.FEATURE_DESCRIPTION,
                .Topic = aEntity.TOPIC,
                .TopicDescription = aEntity.TOPIC_DESCRIPTION,
                .FunctionalAccess = aEntity.FA}
        Public Shared ReadOnly RndvFa_DtoCompiled As Func(Of efm.RndvFa, bli.Model.FunctionalAccessRightDTO) = RndvFa_Dto.Compile()

        Public Shared ReadOnly RndvFlTp_Dto As Expression(Of Func(Of efm.RndvFlTp, bli.Model.FileTypeDTO)) =
            Function(aEntity) New bli.Model.FileTypeDTO With {
                .Description = aEntity.DESCRIPTION,
                .MaximumFileSize = aEntity.MAX_FILE_SIZE}

        Private Shared ReadOnly RndvDcAu_Dto As Expression(Of Func(Of efm.RndvDcAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvDcAu_DtoCompiled As Func(Of efm.RndvDcAu, bli.Model.AttributeDTO) = RndvDcAu_Dto.Compile()

        Public Shared ReadOnly RndvEqMr_Dto As Expression(Of Func(Of efm.RndvEqMr, bli.Model.MeasurementRangesDTO)) =
            Function(aEntity) New bli.Model.MeasurementRangesDTO With {
                .LDtct = aEntity.L_DETECTION_LIMIT,
                .LDtrm = aEntity.L_DETERM_LIMIT,
                .HDtrm = aEntity.H_DETERM_LIMIT,
                .HDtct = aEntity.H_DETECTION_LIMIT,
                .Unit = aEntity.UNIT}

        Private Shared ReadOnly RndvEqCt_Dto As Expression(Of Func(Of efm.RndvEqCt, bli.Model.EquipmentConstantDTO)) =
            Function(aEntity) New bli.Model.EquipmentConstantDTO With {
                .EquipmentId = aEntity.EQ,
                .Sequence = aEntity.SEQ,
                .ManuallyEntered = aEntity.MANUALLY_ENTERED,
                .ValueF = aEntity.VALUE_F,
                .ValueS = aEntity.VALUE_S,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .Sample = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE,
                .Method = aEntity.ME,
                .MethodNode = aEntity.MENODE}
        Public Shared ReadOnly RndvEqCt_DtoCompiled As Func(Of efm.RndvEqCt, bli.Model.EquipmentConstantDTO) = RndvEqCt_Dto.Compile()

        Private Shared ReadOnly RndvEqInt_Dto As Expression(Of Func(Of efm.RndvEqInt, bli.InterventionDTO)) =
            Function(aEntity) New bli.InterventionDTO With {
                .EquipmentId = aEntity.EQ,
                .Version = aEntity.VERSION,
                .InterventionId = aEntity.INTERVENTION,
                .Sequence = aEntity.SEQ,
                .Severity = aEntity.SEVERITY,
                .Description = aEntity.DESCRIPTION,
                .CalValue = If(aEntity.CAL_VAL, CType(Nothing, Decimal)),
                .CalCost = aEntity.CAL_COST,
                .CalTimeValue = If(aEntity.CAL_TIME_VAL, CType(Nothing, Decimal)),
                .CalTimeUnit = aEntity.CAL_TIME_UNIT,
                .FrequencyType = aEntity.FREQ_TP,
                .FrequencyValue = aEntity.FREQ_VAL,
                .FrequencyUnit = aEntity.FREQ_UNIT,
                .LastScheduled = aEntity.LAST_SCHED,
                .LastCount = aEntity.LAST_CNT,
                .LastValue = aEntity.LAST_VAL,
                .GraceValue = If(aEntity.GRACE_VAL, CType(Nothing, Decimal)),
                .GraceUnit = aEntity.GRACE_UNIT,
                .WarningLevel = If(aEntity.WARN_LEVEL, CType(Nothing, Decimal)),
                .WarningUpfront = aEntity.WARN_UPFRONT,
                .WarningGrace = aEntity.WARN_GRACE,
                .UpfrontValue = If(aEntity.UPFRONT_VAL, CType(Nothing, Decimal)),
                .UpfrontUnit = aEntity.UPFRONT_UNIT,
                .SampleType = aEntity.ST,
                .SampleTypeVersion = aEntity.ST_VERSION,
                .MethodDefinition = aEntity.MT,
                .MethodDefinitionVersion = aEntity.MT_VERSION,
                .Sample = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE,
                .Method = aEntity.ME,
                .MethodNode = aEntity.MENODE}
        Public Shared ReadOnly RndvEqInt_DtoCompiled As Func(Of efm.RndvEqInt, bli.InterventionDTO) = RndvEqInt_Dto.Compile()

        Public Shared ReadOnly RndvEqFull_Dto As Expression(Of Func(Of efm.RndvEq, bli.Model.EquipmentFullDTO)) =
            Function(aEntity) New bli.Model.EquipmentFullDTO With {
                .LastComment = aEntity.LAST_COMMENT,
                .ID = aEntity.EQ,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .Category = aEntity.CATEGORY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .SerialNumber = aEntity.SERIAL_NO,
                .Location = aEntity.LO,
                .Supplier = aEntity.SUPPLIER,
                .InvestmentCost = aEntity.INVEST_COST,
                .UsageCost = aEntity.USAGE_COST,
                .InServiceDate = aEntity.IN_SERVICE_DATE,
                .Usage = aEntity.USAGE,
                .LogHistory = aEntity.LOG_HS,
                .WarningLevel = aEntity.WARN_LEVEL,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvEqFull_DtoCompiled As Func(Of efm.RndvEq, bli.Model.EquipmentFullDTO) = RndvEqFull_Dto.Compile()

        Public Shared ReadOnly RndvEq_Dto As Expression(Of Func(Of efm.RndvEq, bli.Model.EquipmentHeaderDTO)) =
            Function(aEntity) New bli.Model.EquipmentHeaderDTO With {
                .ID = aEntity.EQ,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .Category = aEntity.CATEGORY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .SerialNumber = aEntity.SERIAL_NO,
                .Location = aEntity.LO,
                .Supplier = aEntity.SUPPLIER,
                .InvestmentCost = aEntity.INVEST_COST,
                .UsageCost = aEntity.USAGE_COST,
                .InServiceDate = aEntity.IN_SERVICE_DATE,
                .Usage = aEntity.USAGE,
                .LogHistory = aEntity.LOG_HS,
                .WarningLevel = aEntity.WARN_LEVEL,
                .LastComment = aEntity.LAST_COMMENT,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvEqTp_Dto As Expression(Of Func(Of efm.RndvEqTp, bli.Model.EquipmentTypeFullDTO)) =
            Function(aEntity) New bli.Model.EquipmentTypeFullDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndvEt_FullDto As Expression(Of Func(Of efm.RndvEt, bli.Model.EventTemplateFullDTO)) =
            Function(aEntity) New bli.Model.EventTemplateFullDTO With {
                .ID = aEntity.ET,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC,
                .Color = aEntity.COLOR,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvScIc_FullDTO As Expression(Of Func(Of efm.RndvScIc, bli.Model.InfoCardFullDTO)) =
            Function(aEntity) New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsManuallyAdded = aEntity.MANUALLY_ADDED,
                .InfoCardClass = aEntity.IC_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndvRqIc_FullDTO As Expression(Of Func(Of efm.RndvRqIc, bli.Model.InfoCardFullDTO)) =
            Function(aEntity) New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsManuallyAdded = aEntity.MANUALLY_ADDED,
                .InfoCardClass = aEntity.IC_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndvSchEvIc_FullDTO As Expression(Of Func(Of efm.RndvSchEvIc, bli.Model.InfoCardFullDTO)) =
            Function(aEntity) New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE}

        Public Shared ReadOnly RndvSpIc_FullDTO As Expression(Of Func(Of efm.RndvSpIc, bli.Model.InfoCardFullDTO)) =
            Function(aEntity) New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndvPlIc_FullDTO As Expression(Of Func(Of efm.RndvPlIc, bli.Model.InfoCardFullDTO)) =
            Function(aEntity) New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsManuallyAdded = aEntity.MANUALLY_ADDED,
                .InfoCardClass = aEntity.IC_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE}

        Private Shared ReadOnly RndvIpIePsAu_Dto As Expression(Of Func(Of efm.RndvIpIePsAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvIpIePsAu_DtoCompiled As Func(Of efm.RndvIpIePsAu, bli.Model.AttributeDTO) = RndvIpIePsAu_Dto.Compile()

        Public Shared ReadOnly RndvIe_Dto As Expression(Of Func(Of efm.RndvIe, bli.Model.InfoFieldDTO)) =
            Function(aEntity) New bli.Model.InfoFieldDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .ObjectVersion = aEntity.VERSION,
                .Align = aEntity.ALIGN,
                .Format = aEntity.FORMAT,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .InfoFieldClass = aEntity.IE_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .SampleLifeCycleID = aEntity.SC_LC,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .DefaultValueType = aEntity.DEF_VAL_TP,
                .ValidationCF = aEntity.VALID_CF,
                .InheritAttribute = aEntity.INHERIT_AU,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .LastComment = aEntity.LAST_COMMENT,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvIeLy_Dto As Expression(Of Func(Of efm.RndvIeLy, bli.Model.InfoFieldLayoutDTO)) =
            Function(aEntity) New bli.Model.InfoFieldLayoutDTO With {
                .InfoField = aEntity.IE,
                .Layout = aEntity.LY,
                .LayoutVersion = aEntity.LY_VERSION}

        Public Shared ReadOnly RndvIp_Dto As Expression(Of Func(Of efm.RndvIp, bli.InfoProfileHeaderDTO)) =
            Function(aEntity) New bli.InfoProfileHeaderDTO With {
                .ID = aEntity.IP,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .WinSizeX = aEntity.WINSIZE_X,
                .WinSizeY = aEntity.WINSIZE_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .InfoProfileClass = aEntity.IP_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .SampleLifeCycleID = aEntity.SC_LC,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LastComment = aEntity.LAST_COMMENT,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvIp_FullDto As Expression(Of Func(Of efm.RndvIp, bli.InfoProfileFullDTO)) =
            Function(aEntity) New bli.InfoProfileFullDTO With {
                .ID = aEntity.IP,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .WinSizeX = aEntity.WINSIZE_X,
                .WinSizeY = aEntity.WINSIZE_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .InfoProfileClass = aEntity.IP_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .SampleLifeCycleID = aEntity.SC_LC,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LastComment = aEntity.LAST_COMMENT,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvIp_FullDtoCompiled As Func(Of efm.RndvIp, bli.InfoProfileFullDTO) = RndvIp_FullDto.Compile()

        Private Shared ReadOnly RndvIpIeAu_Dto As Expression(Of Func(Of efm.RndvIpIeAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ,
                .Format = aEntity.Format}
        Public Shared ReadOnly RndvIpIeAu_DtoCompiled As Func(Of efm.RndvIpIeAu, bli.Model.AttributeDTO) = RndvIpIeAu_Dto.Compile()

        Public Shared ReadOnly RndvIe_FullDto As Expression(Of Func(Of efm.RndvIe, bli.Model.InfoFieldFullDTO)) =
            Function(aEntity) New bli.Model.InfoFieldFullDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .ObjectVersion = aEntity.VERSION,
                .Align = aEntity.ALIGN,
                .Format = aEntity.FORMAT,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .InfoFieldClass = aEntity.IE_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .SampleLifeCycleID = aEntity.SC_LC,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .DefaultValueType = aEntity.DEF_VAL_TP,
                .ValidationCF = aEntity.VALID_CF,
                .InheritAttribute = aEntity.INHERIT_AU,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .LastComment = aEntity.LAST_COMMENT,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvIe_FullDtoCompiled As Func(Of efm.RndvIe, bli.Model.InfoFieldFullDTO) = RndvIe_FullDto.Compile()

        Public Shared ReadOnly RndvLyBomHeaderDetails_Dto As Expression(Of Func(Of efm.RndvLyBomHeaderDetails, bli.Model.BomHeaderLayoutDetailDTO)) =
            Function(aEntity) New bli.Model.BomHeaderLayoutDetailDTO With {
                .POS_X = aEntity.POS_X,
                .POS_Y = aEntity.POS_Y,
                .Layout = aEntity.LY,
                .Sequence = aEntity.SEQ,
                .ColumnID = aEntity.COL_ID,
                .ColumnType = aEntity.COL_TP,
                .ColumnLength = aEntity.COL_LEN,
                .ColumnOrder = aEntity.COL_ORDER,
                .ColumnAscending = aEntity.COL_ASC,
                .ColumnAlignmentHeader = aEntity.COL_ALIGNMENT_HEADER,
                .ColumnAlignment = aEntity.COL_ALIGNMENT,
                .ColumnHidden = aEntity.COL_HIDDEN,
                .ColumnProtected = aEntity.COL_PROTECTED,
                .ColumnFrozen = aEntity.COL_FROZEN,
                .ColumnResizable = aEntity.COL_RESIZABLE,
                .ColumnFilterable = aEntity.COL_FILTER,
                .DisplayFormat = aEntity.DISP_FORMAT,
                .DisplayStyle = aEntity.DISP_STYLE,
                .DisplayTitle = aEntity.DISP_TITLE,
                .DisplayWidth = aEntity.DISP_WIDTH}

        Public Shared ReadOnly RndvLyDetails_Dto As Expression(Of Func(Of efm.RndvLyDetails, bli.Model.LayoutDetailDTO)) =
            Function(aEntity) New bli.Model.LayoutDetailDTO With {
                .Layout = aEntity.LY,
                .Sequence = aEntity.SEQ,
                .ColumnID = aEntity.COL_ID,
                .ColumnType = aEntity.COL_TP,
                .ColumnLength = aEntity.COL_LEN,
                .ColumnOrder = aEntity.COL_ORDER,
                .ColumnAscending = aEntity.COL_ASC,
                .ColumnAlignmentHeader = aEntity.COL_ALIGNMENT_HEADER,
                .ColumnAlignment = aEntity.COL_ALIGNMENT,
                .ColumnHidden = aEntity.COL_HIDDEN,
                .ColumnProtected = aEntity.COL_PROTECTED,
                .ColumnFrozen = aEntity.COL_FROZEN,
                .ColumnResizable = aEntity.COL_RESIZABLE,
                .ColumnFilterable = aEntity.COL_FILTER,
                .DisplayFormat = aEntity.DISP_FORMAT,
                .DisplayStyle = aEntity.DISP_STYLE,
                .DisplayTitle = aEntity.DISP_TITLE,
                .DisplayWidth = aEntity.DISP_WIDTH}

        Public Shared ReadOnly RndvLy_FullDto As Expression(Of Func(Of efm.RndvLy, bli.Model.LayoutFullDTO)) =
            Function(aEntity) New bli.Model.LayoutFullDTO With {
                .ID = aEntity.LY,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .LayoutType = aEntity.LY_TP,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndvLyHeaders_Dto As Expression(Of Func(Of efm.RndvLy, bli.Model.LayoutHeaderDTO)) =
            Function(aEntity) New bli.Model.LayoutHeaderDTO With {
                .ID = aEntity.LY,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .LayoutType = aEntity.LY_TP,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndvLyTypes_Dto As Expression(Of Func(Of efm.RndvLyTypes, bli.Model.LayoutTypeDTO)) =
            Function(aEntity) New bli.Model.LayoutTypeDTO With {
                .Description = aEntity.DESCRIPTION,
                .LayoutType = aEntity.LY_TP}

        Public Shared ReadOnly RndvLoBase_Dto As Expression(Of Func(Of efm.RndvLo, bli.Model.LocationHeaderDTO)) =
            Function(aEntity) New bli.Model.LocationHeaderDTO With {
                .ID = aEntity.LO,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .LocationType = aEntity.LO_TYPE,
                .TimeZone = aEntity.TIMEZONE,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY}

        Private Shared ReadOnly RndvStLo_Dto As Expression(Of Func(Of efm.RndvStLo, bli.Model.LocationTypeDTO)) =
            Function(aEntity) New bli.Model.LocationTypeDTO With {
                .ID = aEntity.LO,
                .Sequence = aEntity.SEQUENCE}
        Public Shared ReadOnly RndvStLo_DtoCompiled As Func(Of efm.RndvStLo, bli.Model.LocationTypeDTO) = RndvStLo_Dto.Compile()

        Public Shared ReadOnly RndvLo_Dto As Expression(Of Func(Of efm.RndvLo, bli.Model.LocationHeaderDTO)) =
            Function(aEntity) New bli.Model.LocationHeaderDTO With {
                .ID = aEntity.LO,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .LocationType = aEntity.LO_TYPE,
                .TimeZone = aEntity.TIMEZONE,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY}
        Public Shared ReadOnly RndvLo_DtoCompiled As Func(Of efm.RndvLo, bli.Model.LocationHeaderDTO) = RndvLo_Dto.Compile()

        Private Shared ReadOnly RndvRtLo_Dto As Expression(Of Func(Of efm.RndvRtLo, bli.Model.LocationTypeDTO)) =
            Function(aEntity) New bli.Model.LocationTypeDTO With {
                .ID = aEntity.LO,
                .Sequence = aEntity.SEQUENCE}
        Public Shared ReadOnly RndvRtLo_DtoCompiled As Func(Of efm.RndvRtLo, bli.Model.LocationTypeDTO) = RndvRtLo_Dto.Compile()

        Private Shared ReadOnly RndvScLo_Dto As Expression(Of Func(Of efm.RndvScLo, bli.Model.LocationTypeDTO)) =
            Function(aEntity) New bli.Model.LocationTypeDTO With {
                .ID = aEntity.LO,
                .Sequence = aEntity.SEQUENCE}
        Public Shared ReadOnly RndvScLo_DtoCompiled As Func(Of efm.RndvScLo, bli.Model.LocationTypeDTO) = RndvScLo_Dto.Compile()

        Private Shared ReadOnly RndvRqLo_Dto As Expression(Of Func(Of efm.RndvRqLo, bli.Model.LocationTypeDTO)) =
            Function(aEntity) New bli.Model.LocationTypeDTO With {
                .ID = aEntity.LO,
                .Sequence = aEntity.SEQUENCE}
        Public Shared ReadOnly RndvRqLo_DtoCompiled As Func(Of efm.RndvRqLo, bli.Model.LocationTypeDTO) = RndvRqLo_Dto.Compile()

        Public Shared ReadOnly RndvLoType_Dto As Expression(Of Func(Of efm.RndvLoType, bli.Model.LocationTypeDTO)) =
            Function(aEntity) New bli.Model.LocationTypeDTO With {
                .Description = aEntity.DESCRIPTION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .GUID = aEntity.GUID,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY}

        Public Shared ReadOnly RndvMtMr_Dto As Expression(Of Func(Of efm.RndvMtMr, bli.Model.MeasurementRangesDTO)) =
            Function(aEntity) New bli.Model.MeasurementRangesDTO With {
                .LDtct = aEntity.L_DETECTION_LIMIT,
                .LDtrm = aEntity.L_DETERM_LIMIT,
                .HDtrm = aEntity.H_DETERM_LIMIT,
                .HDtct = aEntity.H_DETECTION_LIMIT,
                .Unit = aEntity.UNIT}

        Public Shared ReadOnly RndvMtCell_Dto As Expression(Of Func(Of efm.RndvMtCell, bli.Model.MethodCellHeaderDTO)) =
            Function(aEntity) New bli.Model.MethodCellHeaderDTO With {
                .ColumnGroup = aEntity.COL_GROUP,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .CellId = aEntity.CELL,
                .ValueF = aEntity.VALUE_F,
                .ValueS = aEntity.VALUE_S,
                .CellType = aEntity.CELL_TP,
                .PositionX = aEntity.POS_X,
                .PositionY = aEntity.POS_Y,
                .Align = aEntity.ALIGN,
                .WinSizeX = aEntity.WINSIZE_X,
                .WinSizeY = aEntity.WINSIZE_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .InputType = aEntity.INPUT_TP,
                .SaveType = aEntity.SAVE_TP,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .Dilution = aEntity.DILUTION,
                .CalculationType = aEntity.CALC_TP,
                .CalculationFormula = aEntity.CALC_FORMULA,
                .MaxX = aEntity.MAX_X,
                .MaxY = aEntity.MAX_Y,
                .MultiSelected = aEntity.MULTI_SELECT,
                .Version = aEntity.VERSION,
                .Sequence = aEntity.SEQ,
                .InputPP = aEntity.INPUT_PP,
                .InputPPVersion = aEntity.INPUT_PP_VERSION,
                .InputPR = aEntity.INPUT_PR,
                .InputPRVersion = aEntity.INPUT_PR_VERSION,
                .InputMT = aEntity.INPUT_MT,
                .InputMTVersion = aEntity.INPUT_MT_VERSION,
                .InputSource = aEntity.INPUT_SOURCE,
                .SavePP = aEntity.SAVE_PP,
                .SavePPVersion = aEntity.SAVE_PP_VERSION,
                .SavePR = aEntity.SAVE_PR,
                .SavePRVersion = aEntity.SAVE_PR_VERSION,
                .SaveMT = aEntity.SAVE_MT,
                .SaveMTVersion = aEntity.SAVE_MT_VERSION,
                .SaveID = aEntity.SAVE_ID,
                .CreateNew = aEntity.CREATE_NEW,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .LayoutId = aEntity.LY}

        Public Shared ReadOnly RndvMt_FullDto As Expression(Of Func(Of efm.RndvMt, bli.Model.MethodDefinitionFullDTO)) =
            Function(aEntity) New bli.Model.MethodDefinitionFullDTO With {
                .ObjectVersion = aEntity.VERSION,
                .Description = aEntity.DESCRIPTION,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .AutoCreateCells = aEntity.AUTO_CREATE_CELLS,
                .Executor = aEntity.EXECUTOR,
                .Format = aEntity.FORMAT,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Unit = aEntity.UNIT,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ConfirmComplete = aEntity.CONFIRM_COMPLETE,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LastComment = aEntity.LAST_COMMENT,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AccessRight}
        Public Shared ReadOnly RndvMt_FullDtoCompiled As Func(Of efm.RndvMt, bli.Model.MethodDefinitionFullDTO) = RndvMt_FullDto.Compile()

        Private Shared ReadOnly RndvScMeCell_MeCellDto As Expression(Of Func(Of efm.RndvScMeCell, bli.Model.MethodCellHeaderDTO)) =
            Function(aEntity) New bli.Model.MethodCellHeaderDTO With {
                .SampleId = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE,
                .Method = aEntity.ME,
                .MethodNode = aEntity.MENODE,
                .ColumnGroup = aEntity.COL_GROUP,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .CellId = aEntity.CELL,
                .CellNode = aEntity.CELLNODE,
                .Reanalysis = aEntity.REANALYSIS,
                .ValueF = aEntity.VALUE_F,
                .ValueS = aEntity.VALUE_S,
                .Value_R = aEntity.VALUE_R,
                .CellType = aEntity.CELL_TP,
                .PositionX = aEntity.POS_X,
                .PositionY = aEntity.POS_Y,
                .Align = aEntity.ALIGN,
                .WinSizeX = aEntity.WINSIZE_X,
                .WinSizeY = aEntity.WINSIZE_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .Equipment = aEntity.EQ,
                .EquipmentVersion = aEntity.EQ_VERSION,
                .CalculationType = aEntity.CALC_TP,
                .CalculationFormula = aEntity.CALC_FORMULA,
                .MaxX = aEntity.MAX_X,
                .MaxY = aEntity.MAX_Y,
                .MultiSelected = aEntity.MULTI_SELECT,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .LayoutId = aEntity.LY}
        Public Shared ReadOnly RndvScMeCell_MeCellDtoCompiled As Func(Of efm.RndvScMeCell, bli.Model.MethodCellHeaderDTO) = RndvScMeCell_MeCellDto.Compile()

        Public Shared ReadOnly RndvPr_FullDto As Expression(Of Func(Of efm.RndvPr, bli.Model.ParameterDefinitionFullDTO)) =
            Function(aEntity) New bli.Model.ParameterDefinitionFullDTO With {
                .ID = aEntity.PR,
                .ObjectVersion = aEntity.PR_VERSION,
                .Description = aEntity.DESCRIPTION,
                .LogHistory = aEntity.LOG_HS,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .DefaultValue = aEntity.DEF_VAL,
                .DefaultValueType = aEntity.DEF_VAL_TP,
                .Delay = aEntity.DELAY,
                .DelayUnit = aEntity.DELAY_UNIT,
                .SampleLifeCycleID = aEntity.SC_LC,
                .AlarmOrder = aEntity.ALARM_ORDER,
                .SetASpecs = aEntity.SETA_SPECS,
                .SetATarget = aEntity.SETA_TARGET,
                .SetBSpecs = aEntity.SETB_SPECS,
                .SetBTarget = aEntity.SETB_TARGET,
                .SetCSpecs = aEntity.SETC_SPECS,
                .SetCTarget = aEntity.SETC_TARGET,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .CalculationMethod = aEntity.CALC_METHOD,
                .CalculationCustomFunction = aEntity.CALC_CF,
                .LastComment = aEntity.LAST_COMMENT,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvPr_FullDtoCompiled As Func(Of efm.RndvPr, bli.Model.ParameterDefinitionFullDTO) = RndvPr_FullDto.Compile()

        Private Shared ReadOnly RndvPrMtAu_Dto As Expression(Of Func(Of efm.RndvPrMtAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ}
        Public Shared ReadOnly RndvPrMtAu_DtoCompiled As Func(Of efm.RndvPrMtAu, bli.Model.AttributeDTO) = RndvPrMtAu_Dto.Compile()

        Public Shared ReadOnly RndvMt_Dto As Expression(Of Func(Of efm.RndvMt, bli.Model.MethodDefinitionHeaderDTO)) =
            Function(aEntity) New bli.Model.MethodDefinitionHeaderDTO With {
                .ObjectVersion = aEntity.VERSION,
                .Description = aEntity.DESCRIPTION,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .AutoCreateCells = aEntity.AUTO_CREATE_CELLS,
                .Executor = aEntity.EXECUTOR,
                .Format = aEntity.FORMAT,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Unit = aEntity.UNIT,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ConfirmComplete = aEntity.CONFIRM_COMPLETE,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LastComment = aEntity.LAST_COMMENT,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AccessRight}

        Public Shared ReadOnly RndvPr_Dto As Expression(Of Func(Of efm.RndvPr, bli.Model.ParameterDefinitionFullDTO)) =
            Function(aEntity) New bli.Model.ParameterDefinitionFullDTO With {
                .ID = aEntity.PR,
                .ObjectVersion = aEntity.PR_VERSION,
                .Description = aEntity.DESCRIPTION,
                .LogHistory = aEntity.LOG_HS,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .DefaultValue = aEntity.DEF_VAL,
                .DefaultValueType = aEntity.DEF_VAL_TP,
                .Delay = aEntity.DELAY,
                .DelayUnit = aEntity.DELAY_UNIT,
                .SampleLifeCycleID = aEntity.SC_LC,
                .AlarmOrder = aEntity.ALARM_ORDER,
                .SetASpecs = aEntity.SETA_SPECS,
                .SetATarget = aEntity.SETA_TARGET,
                .SetBSpecs = aEntity.SETB_SPECS,
                .SetBTarget = aEntity.SETB_TARGET,
                .SetCSpecs = aEntity.SETC_SPECS,
                .SetCTarget = aEntity.SETC_TARGET,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .CalculationMethod = aEntity.CALC_METHOD,
                .CalculationCustomFunction = aEntity.CALC_CF,
                .LastComment = aEntity.LAST_COMMENT,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvPp_Dto As Expression(Of Func(Of efm.RndvPp, bli.Model.ParameterProfileFullDTO)) =
            Function(aEntity) New bli.Model.ParameterProfileFullDTO With {
                .ObjectVersion = aEntity.VERSION,
                .Delay = aEntity.DELAY,
                .DelayUnit = aEntity.DELAY_UNIT,
                .Description = aEntity.DESCRIPTION,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Format = aEntity.FORMAT,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ConfirmAssignment = aEntity.CONFIRM_ASSIGN,
                .NeverCreateMethods = aEntity.NEVER_CREATE_METHODS,
                .SampleLifeCycleID = aEntity.SC_LC,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LastComment = aEntity.LAST_COMMENT,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .CONTEXT = aEntity.CONTEXT,
                .CONTEXT_KEY1 = aEntity.CONTEXT_KEY1,
                .CONTEXT_KEY2 = aEntity.CONTEXT_KEY2,
                .CONTEXT_KEY3 = aEntity.CONTEXT_KEY3,
                .CONTEXT_KEY4 = aEntity.CONTEXT_KEY4,
                .CONTEXT_KEY5 = aEntity.CONTEXT_KEY5,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvPp_DtoCompiled As Func(Of efm.RndvPp, bli.Model.ParameterProfileFullDTO) = RndvPp_Dto.Compile()

        Public Shared ReadOnly RndvPp_FullDto As Expression(Of Func(Of efm.RndvPp, bli.Model.ParameterProfileFullDTO)) =
            Function(aEntity) New bli.Model.ParameterProfileFullDTO With {
                .ObjectVersion = aEntity.VERSION,
                .Delay = aEntity.DELAY,
                .DelayUnit = aEntity.DELAY_UNIT,
                .Description = aEntity.DESCRIPTION,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Format = aEntity.FORMAT,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ConfirmAssignment = aEntity.CONFIRM_ASSIGN,
                .NeverCreateMethods = aEntity.NEVER_CREATE_METHODS,
                .SampleLifeCycleID = aEntity.SC_LC,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LastComment = aEntity.LAST_COMMENT,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .CONTEXT = aEntity.CONTEXT,
                .CONTEXT_KEY1 = aEntity.CONTEXT_KEY1,
                .CONTEXT_KEY2 = aEntity.CONTEXT_KEY2,
                .CONTEXT_KEY3 = aEntity.CONTEXT_KEY3,
                .CONTEXT_KEY4 = aEntity.CONTEXT_KEY4,
                .CONTEXT_KEY5 = aEntity.CONTEXT_KEY5,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvPp_FullDtoCompiled As Func(Of efm.RndvPp, bli.Model.ParameterProfileFullDTO) = RndvPp_FullDto.Compile()

        Private Shared ReadOnly RndvPlIcAu_Dto As Expression(Of Func(Of efm.RndvPlIcAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvPlIcAu_DtoCompiled As Func(Of efm.RndvPlIcAu, bli.Model.AttributeDTO) = RndvPlIcAu_Dto.Compile()

        Private Shared ReadOnly RndvPlAu_Dto As Expression(Of Func(Of efm.RndvPlAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvPlAu_DtoCompiled As Func(Of efm.RndvPlAu, bli.Model.AttributeDTO) = RndvPlAu_Dto.Compile()

        Public Shared ReadOnly RndvPlIc_Dto As Expression(Of Func(Of efm.RndvPlIc, bli.Model.InfoCardFullDTO)) =
            Function(aEntity) New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsManuallyAdded = aEntity.MANUALLY_ADDED,
                .InfoCardClass = aEntity.IC_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE}

        Private Shared ReadOnly RndvPlIi_Dto As Expression(Of Func(Of efm.RndvPlIi, bli.Model.InfoFieldFullDTO)) =
            Function(aEntity) New bli.Model.InfoFieldFullDTO With {
                .InfoCard = aEntity.IC,
                .ID = aEntity.II,
                .PositionX = aEntity.POS_X,
                .PositionY = aEntity.POS_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .CalculationFormula = aEntity.CALC_FORMULA,
                .Identifier = aEntity.IDENTIFIER,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvPlIi_DtoCompiled As Func(Of efm.RndvPlIi, bli.Model.InfoFieldFullDTO) = RndvPlIi_Dto.Compile()

        Public Shared ReadOnly RndvPlIi_FullDto As Expression(Of Func(Of efm.RndvPlIi, bli.Model.InfoFieldFullDTO)) =
            Function(aEntity) New bli.Model.InfoFieldFullDTO With {
                .InfoCard = aEntity.IC,
                .ID = aEntity.II,
                .PositionX = aEntity.POS_X,
                .PositionY = aEntity.POS_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .CalculationFormula = aEntity.CALC_FORMULA,
                .Identifier = aEntity.IDENTIFIER,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvPl_FullDto As Expression(Of Func(Of efm.RndvPl, bli.Model.PlateFullDTO)) =
            Function(aEntity) New bli.Model.PlateFullDTO With {
                .ID = aEntity.PL,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .CreationDate = aEntity.CREATION_DATE,
                .PlateHeaderCF = aEntity.PLATEHEADER_CF,
                .CreatedBy = aEntity.CREATED_BY,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .DueDate = aEntity.DUE_DATE,
                .Priority = aEntity.PRIORITY,
                .Date1 = aEntity.DATE1,
                .Date2 = aEntity.DATE2,
                .Date3 = aEntity.DATE3,
                .Date4 = aEntity.DATE4,
                .Date5 = aEntity.DATE5,
                .Responsible = aEntity.RESPONSIBLE,
                .Complete = aEntity.COMPLETE,
                .LastComment = aEntity.LAST_COMMENT,
                .WellAssignmentLayoutId = If(aEntity.WELL_ASSIGNMENT_LY, CType(Nothing, Decimal)),
                .WellAssignmentLayoutVersion = If(aEntity.WELL_ASSIGNMENT_LY_VERSION, CType(Nothing, Decimal)),
                .WellDataEntryLayoutId = If(aEntity.WELL_DATA_ENTRY_LY, CType(Nothing, Decimal)),
                .WellDataEntryLayoutVersion = If(aEntity.WELL_DATA_ENTRY_LY_VERSION, CType(Nothing, Decimal)),
                .WellValidationLayoutId = If(aEntity.WELL_VALIDATION_LY, CType(Nothing, Decimal)),
                .WellValidationLayoutVersion = If(aEntity.WELL_VALIDATION_LY_VERSION, CType(Nothing, Decimal)),
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvPlt_HeaderDto As Expression(Of Func(Of efm.RndvPlt, bli.Model.PlateTypeHeaderDTO)) =
            Function(aEntity) New bli.Model.PlateTypeHeaderDTO With {
                .ID = aEntity.PT,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .WellAssignmentLayout = aEntity.WELL_ASSIGNMENT_LY,
                .WellAssignmentLayoutVersion = aEntity.WELL_ASSIGNMENT_LY_VERSION,
                .WellDataEntryLayout = aEntity.WELL_DATA_ENTRY_LY,
                .WellDataEntryLayoutVersion = aEntity.WELL_DATA_ENTRY_LY_VERSION,
                .WellValidationLayout = aEntity.WELL_VALIDATION_LY,
                .WellValidationLayoutVersion = aEntity.WELL_VALIDATION_LY_VERSION,
                .PlateHeaderCF = aEntity.PLATEHEADER_CF,
                .FillingPatternCF = aEntity.FILLING_PATTERN_CF,
                .ResultValidationCF = aEntity.RESULTVALIDATION_CF,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Private Shared ReadOnly RndvPltIpAu_Dto As Expression(Of Func(Of efm.RndvPltIpAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ}
        Public Shared ReadOnly RndvPltIpAu_DtoCompiled As Func(Of efm.RndvPltIpAu, bli.Model.AttributeDTO) = RndvPltIpAu_Dto.Compile()

        Public Shared ReadOnly RndvPlt_FullDto As Expression(Of Func(Of efm.RndvPlt, bli.Model.PlateTypeFullDTO)) =
            Function(aEntity) New bli.Model.PlateTypeFullDTO With {
                .ID = aEntity.PT,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .WellAssignmentLayout = aEntity.WELL_ASSIGNMENT_LY,
                .WellAssignmentLayoutVersion = aEntity.WELL_ASSIGNMENT_LY_VERSION,
                .WellDataEntryLayout = aEntity.WELL_DATA_ENTRY_LY,
                .WellDataEntryLayoutVersion = aEntity.WELL_DATA_ENTRY_LY_VERSION,
                .WellValidationLayout = aEntity.WELL_VALIDATION_LY,
                .WellValidationLayoutVersion = aEntity.WELL_VALIDATION_LY_VERSION,
                .PlateHeaderCF = aEntity.PLATEHEADER_CF,
                .FillingPatternCF = aEntity.FILLING_PATTERN_CF,
                .ResultValidationCF = aEntity.RESULTVALIDATION_CF,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvPlt_FullDtoCompiled As Func(Of efm.RndvPlt, bli.Model.PlateTypeFullDTO) = RndvPlt_FullDto.Compile()

        Public Shared ReadOnly RndvWellType_Dto As Expression(Of Func(Of efm.RndvWellType, bli.Model.WellTypeDTO)) =
            Function(aEntity) New bli.Model.WellTypeDTO With {
                .Description = aEntity.DESCRIPTION,
                .Style = aEntity.STYLE,
                .AssignmentObjectType = aEntity.ASSIGNMENT_OBJ_TP,
                .LogHistory = aEntity.LOG_HS}

        Private Shared ReadOnly RndvPcAu_Dto As Expression(Of Func(Of efm.RndvPcAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvPcAu_DtoCompiled As Func(Of efm.RndvPcAu, bli.Model.AttributeDTO) = RndvPcAu_Dto.Compile()

        Public Shared ReadOnly RndvPtCs_FullDto As Expression(Of Func(Of efm.RndvPtCs, bli.Model.ConditionSetFullDTO)) =
            Function(aEntity) New bli.Model.ConditionSetFullDTO With {
                .ID = aEntity.CS,
                .Description = aEntity.DESCRIPTION}

        Private Shared ReadOnly RndvPtIpAu_Dto As Expression(Of Func(Of efm.RndvPtIpAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ}
        Public Shared ReadOnly RndvPtIpAu_DtoCompiled As Func(Of efm.RndvPtIpAu, bli.Model.AttributeDTO) = RndvPtIpAu_Dto.Compile()

        Public Shared ReadOnly RndvPt_FullDto As Expression(Of Func(Of efm.RndvPt, bli.Model.ProtocolFullDTO)) =
            Function(aEntity) New bli.Model.ProtocolFullDTO With {
                .Status = aEntity.SS,
                .ID = aEntity.PT,
                .ObjectVersion = aEntity.VERSION,
                .Active = aEntity.ACTIVE,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .ConfirmUserId = aEntity.CONFIRM_USERID,
                .FrequencyType = aEntity.FREQ_TP,
                .FrequencyValue = aEntity.FREQ_VAL,
                .FrequencyUnit = aEntity.FREQ_UNIT,
                .InvertFrequency = aEntity.INVERT_FREQ,
                .LastScheduled = aEntity.LAST_SCHED,
                .LastCount = aEntity.LAST_CNT,
                .LastValue = aEntity.LAST_VAL,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .PlannedResponsible = aEntity.PLANNED_RESPONSIBLE,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LastComment = aEntity.LAST_COMMENT,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvRpHeader_Dto As Expression(Of Func(Of efm.RndvRp, bli.Model.ReportHeaderDTO)) =
            Function(aEntity) New bli.Model.ReportHeaderDTO With {
                .ID = aEntity.RP,
                .Version = aEntity.VERSION,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndfGetRpList_Result_Dto As Expression(Of Func(Of efm.RndfGetRpList_Result, bli.Model.ReportHeaderDTO)) =
            Function(aEntity) New bli.Model.ReportHeaderDTO With {
                .Version = aEntity.VERSION,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC,
                .Sequence = aEntity.SEQ,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Private Shared ReadOnly RndvRq_Dto As Expression(Of Func(Of efm.RndvRq, bli.Model.RequestHeaderDTO)) =
            Function(aEntity) New bli.Model.RequestHeaderDTO With {
                .ID = aEntity.RQ,
                .ShortDescription = aEntity.SHORT_DESC,
                .CONTEXT = aEntity.CONTEXT,
                .Description = aEntity.DESCRIPTION,
                .CreationDate = aEntity.CREATION_DATE,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .SamplingDate = aEntity.SAMPLING_DATE,
                .CreatedBy = aEntity.CREATED_BY,
                .RequestClass = aEntity.RQ_CLASS,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .DueDate = aEntity.DUE_DATE,
                .Date1 = aEntity.DATE1,
                .Date2 = aEntity.DATE2,
                .Date3 = aEntity.DATE3,
                .Date4 = aEntity.DATE4,
                .Date5 = aEntity.DATE5,
                .AllowAnySampleType = aEntity.ALLOW_ANY_ST,
                .AllowNewSample = aEntity.ALLOW_NEW_SC,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .HasFormulaWorkbench = aEntity.HAS_FORMULAWORKBENCH,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LogHistory = aEntity.LOG_HS,
                .Priority = aEntity.PRIORITY,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .LastComment = aEntity.LAST_COMMENT,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvRq_DtoCompiled As Func(Of efm.RndvRq, bli.Model.RequestHeaderDTO) = RndvRq_Dto.Compile()

        Private Shared ReadOnly RndvRqAu_Dto As Expression(Of Func(Of efm.RndvRqAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvRqAu_DtoCompiled As Func(Of efm.RndvRqAu, bli.Model.AttributeDTO) = RndvRqAu_Dto.Compile()

        Private Shared ReadOnly RndvRqIcAu_Dto As Expression(Of Func(Of efm.RndvRqIcAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvRqIcAu_DtoCompiled As Func(Of efm.RndvRqIcAu, bli.Model.AttributeDTO) = RndvRqIcAu_Dto.Compile()

        Public Shared Function RndvRqIc_HeaderDTO(aEntity As efm.RndvRqIc) As bli.Model.InfoCardFullDTO
            Return New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsManuallyAdded = aEntity.MANUALLY_ADDED,
                .InfoCardClass = aEntity.IC_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .UNIQUE_ID = aEntity.UNIQUE_ID}
        End Function

        Public Shared ReadOnly RndvRqIi_FullDto As Expression(Of Func(Of efm.RndvRqIi, bli.Model.InfoFieldFullDTO)) =
            Function(aEntity) New bli.Model.InfoFieldFullDTO With {
                .InfoCard = aEntity.IC,
                .ID = aEntity.II,
                .PositionX = aEntity.POS_X,
                .PositionY = aEntity.POS_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .CalculationFormula = aEntity.CALC_FORMULA,
                .Identifier = aEntity.IDENTIFIER,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .AccessRight = aEntity.AR}

        Private Shared ReadOnly RndvRqSp_Dto As Expression(Of Func(Of efm.RndvRqSp, bli.Belmebex.Model.AssignedSpecificationDTO)) =
            Function(aEntity) New bli.Belmebex.Model.AssignedSpecificationDTO With {
                .ID = aEntity.SP}
        Public Shared ReadOnly RndvRqSp_DtoCompiled As Func(Of efm.RndvRqSp, bli.Belmebex.Model.AssignedSpecificationDTO) = RndvRqSp_Dto.Compile()

        Public Shared ReadOnly RndvRt_Dto As Expression(Of Func(Of efm.RndvRt, bli.Model.RequestTemplateFullDTO)) =
            Function(aEntity) New bli.Model.RequestTemplateFullDTO With {
                .ID = aEntity.RT,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ConfirmUserId = aEntity.CONFIRM_USERID,
                .FrequencyType = aEntity.FREQ_TP,
                .FrequencyValue = aEntity.FREQ_VAL,
                .FrequencyUnit = aEntity.FREQ_UNIT,
                .InvertFrequency = aEntity.INVERT_FREQ,
                .LastScheduled = aEntity.LAST_SCHED,
                .LastCount = aEntity.LAST_CNT,
                .LastValue = aEntity.LAST_VAL,
                .Priority = aEntity.PRIORITY,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .AllowAnySampleType = aEntity.ALLOW_ANY_ST,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .HasFormulaWorkbench = aEntity.HAS_FORMULAWORKBENCH,
                .AllowNewSample = aEntity.ALLOW_NEW_SC,
                .AddSampleTypeParameterProfile = aEntity.ADD_STPP,
                .PlannedResponsible = aEntity.PLANNED_RESPONSIBLE,
                .ShortDescription = aEntity.SHORT_DESC,
                .RequestLifeCycle = aEntity.RQ_LC,
                .RequestLifeCycleVersion = aEntity.RQ_LC_VERSION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .InheritGroupKey = aEntity.INHERIT_GK,
                .RequestTemplateClass = aEntity.RT_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .CONTEXT = aEntity.CONTEXT,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvRt_FullDto As Expression(Of Func(Of efm.RndvRt, bli.Model.RequestTemplateFullDTO)) =
            Function(aEntity) New bli.Model.RequestTemplateFullDTO With {
                .ID = aEntity.RT,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ConfirmUserId = aEntity.CONFIRM_USERID,
                .FrequencyType = aEntity.FREQ_TP,
                .FrequencyValue = aEntity.FREQ_VAL,
                .FrequencyUnit = aEntity.FREQ_UNIT,
                .InvertFrequency = aEntity.INVERT_FREQ,
                .LastScheduled = aEntity.LAST_SCHED,
                .LastCount = aEntity.LAST_CNT,
                .LastValue = aEntity.LAST_VAL,
                .Priority = aEntity.PRIORITY,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .AllowAnySampleType = aEntity.ALLOW_ANY_ST,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .HasFormulaWorkbench = aEntity.HAS_FORMULAWORKBENCH,
                .AllowNewSample = aEntity.ALLOW_NEW_SC,
                .AddSampleTypeParameterProfile = aEntity.ADD_STPP,
                .PlannedResponsible = aEntity.PLANNED_RESPONSIBLE,
                .ShortDescription = aEntity.SHORT_DESC,
                .RequestLifeCycle = aEntity.RQ_LC,
                .RequestLifeCycleVersion = aEntity.RQ_LC_VERSION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .InheritGroupKey = aEntity.INHERIT_GK,
                .RequestTemplateClass = aEntity.RT_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .CONTEXT = aEntity.CONTEXT,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvRt_FullDtoCompiled As Func(Of efm.RndvRt, bli.Model.RequestTemplateFullDTO) = RndvRt_FullDto.Compile()

        Public Shared ReadOnly RndvRtCl_Dto As Expression(Of Func(Of efm.RndvRtCl, bli.Model.RequestClassDTO)) =
            Function(aEntity) New bli.Model.RequestClassDTO With {
                .Description = aEntity.DESCRIPTION,
                .LogHistory = aEntity.LOG_HS,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndvRtCl_Default_Dto As Expression(Of Func(Of efm.RndvRtCl, bli.Model.RequestClassDTO)) =
            Function(aEntity) New bli.Model.RequestClassDTO With {
                .Description = aEntity.DESCRIPTION,
                .LogHistory = aEntity.LOG_HS,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Private Shared ReadOnly RndvRtIpAu_Dto As Expression(Of Func(Of efm.RndvRtIpAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ}
        Public Shared ReadOnly RndvRtIpAu_DtoCompiled As Func(Of efm.RndvRtIpAu, bli.Model.AttributeDTO) = RndvRtIpAu_Dto.Compile()

        Private Shared ReadOnly RndvRtRtAu_Dto As Expression(Of Func(Of efm.RndvRtRtAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ}
        Public Shared ReadOnly RndvRtRtAu_DtoCompiled As Func(Of efm.RndvRtRtAu, bli.Model.AttributeDTO) = RndvRtRtAu_Dto.Compile()

        Public Shared ReadOnly RndvRtSt_RTSTFullDto As Expression(Of Func(Of efm.RndvRtSt, bli.Model.RequestTemplateSampleTypeFullDTO)) =
            Function(aEntity) New bli.Model.RequestTemplateSampleTypeFullDTO With {
                .RT = aEntity.RT,
                .Version = aEntity.VERSION,
                .ST = aEntity.ST,
                .ST_Version = aEntity.ST_VERSION,
                .Delay = aEntity.DELAY,
                .Sequence = aEntity.SEQ,
                .Position = aEntity.POSITION,
                .FrequencyType = aEntity.FREQ_TP,
                .FrequencyValue = aEntity.FREQ_VAL,
                .FrequencyUnit = aEntity.FREQ_UNIT,
                .InvertFrequency = aEntity.INVERT_FREQ,
                .LastScheduled = aEntity.LAST_SCHED,
                .LastCount = aEntity.LAST_CNT,
                .LastValue = aEntity.LAST_VAL}

        Public Shared ReadOnly RndvSt_Dto As Expression(Of Func(Of efm.RndvSt, bli.Model.SampleTypeHeaderDTO)) =
            Function(aEntity) New bli.Model.SampleTypeHeaderDTO With {
                .ID = aEntity.ST,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ConfirmUserId = aEntity.CONFIRM_USERID,
                .ShelfLifeValue = aEntity.SHELF_LIFE_VAL,
                .ShelfLifeUnit = aEntity.SHELF_LIFE_UNIT,
                .FrequencyType = aEntity.FREQ_TP,
                .FrequencyValue = aEntity.FREQ_VAL,
                .FrequencyUnit = aEntity.FREQ_UNIT,
                .InvertFrequency = aEntity.INVERT_FREQ,
                .LastScheduled = aEntity.LAST_SCHED,
                .LastCount = aEntity.LAST_CNT,
                .LastValue = aEntity.LAST_VAL,
                .Priority = aEntity.PRIORITY,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .AllowAnyParameterProfile = aEntity.ALLOW_ANY_PP,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .SampleLifeCycleID = aEntity.SC_LC,
                .SampleLifeCycleVersion = aEntity.SC_LC_VERSION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .InheritGroupKey = aEntity.INHERIT_GK,
                .SampleTypeClass = aEntity.ST_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvSc_Dto As Expression(Of Func(Of efm.RndvSc, bli.Model.SampleHeaderDTO)) =
            Function(aEntity) New bli.Model.SampleHeaderDTO With {
                .ID = aEntity.SC,
                .Description = aEntity.DESCRIPTION,
                .CreationDate = aEntity.CREATION_DATE,
                .ShelfLifeValue = aEntity.SHELF_LIFE_VAL,
                .ShelfLifeUnit = aEntity.SHELF_LIFE_UNIT,
                .SamplingDate = aEntity.SAMPLING_DATE,
                .CreatedBy = aEntity.CREATED_BY,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .Priority = aEntity.PRIORITY,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .AllowAnyParameterProfile = aEntity.ALLOW_ANY_PP,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .SampleClass = aEntity.SC_CLASS,
                .Date1 = aEntity.DATE1,
                .Date2 = aEntity.DATE2,
                .Date3 = aEntity.DATE3,
                .Date4 = aEntity.DATE4,
                .Date5 = aEntity.DATE5,
                .LogHistory = aEntity.LOG_HS,
                .LastComment = aEntity.LAST_COMMENT,
                .IsIntervention = aEntity.IS_INTERVENTION,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Private Shared ReadOnly RndvScAu_Dto As Expression(Of Func(Of efm.RndvScAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvScAu_DtoCompiled As Func(Of efm.RndvScAu, bli.Model.AttributeDTO) = RndvScAu_Dto.Compile()

        Private Shared ReadOnly RndvScIcAu_Dto As Expression(Of Func(Of efm.RndvScIcAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvScIcAu_DtoCompiled As Func(Of efm.RndvScIcAu, bli.Model.AttributeDTO) = RndvScIcAu_Dto.Compile()

        Private Shared ReadOnly RndvScIc_HeaderDTO As Expression(Of Func(Of efm.RndvScIc, bli.Model.InfoCardFullDTO)) =
            Function(aEntity) New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsManuallyAdded = aEntity.MANUALLY_ADDED,
                .InfoCardClass = aEntity.IC_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .UNIQUE_ID = aEntity.UNIQUE_ID}
        Public Shared ReadOnly RndvScIc_HeaderDTOCompiled As Func(Of efm.RndvScIc, bli.Model.InfoCardFullDTO) = RndvScIc_HeaderDTO.Compile()

        Private Shared ReadOnly RndvScIi_Dto As Expression(Of Func(Of efm.RndvScIi, bli.Model.InfoFieldFullDTO)) =
            Function(aEntity) New bli.Model.InfoFieldFullDTO With {
                .InfoCard = aEntity.IC,
                .ID = aEntity.II,
                .PositionX = aEntity.POS_X,
                .PositionY = aEntity.POS_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .CalculationFormula = aEntity.CALC_FORMULA,
                .Identifier = aEntity.IDENTIFIER,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvScIi_DtoCompiled As Func(Of efm.RndvScIi, bli.Model.InfoFieldFullDTO) = RndvScIi_Dto.Compile()

        Public Shared ReadOnly RndvScIi_FullDto As Expression(Of Func(Of efm.RndvScIi, bli.Model.InfoFieldFullDTO)) =
            Function(aEntity) New bli.Model.InfoFieldFullDTO With {
                .InfoCard = aEntity.IC,
                .ID = aEntity.II,
                .PositionX = aEntity.POS_X,
                .PositionY = aEntity.POS_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .CalculationFormula = aEntity.CALC_FORMULA,
                .Identifier = aEntity.IDENTIFIER,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .AccessRight = aEntity.AR}

        Private Shared ReadOnly RndvMtCm_Dto As Expression(Of Func(Of efm.RndvMtCm, bli.Model.CompetenceHeaderDTO)) =
            Function(aEntity) New bli.Model.CompetenceHeaderDTO With {
                .ID = aEntity.CM}
        Public Shared ReadOnly RndvMtCm_DtoCompiled As Func(Of efm.RndvMtCm, bli.Model.CompetenceHeaderDTO) = RndvMtCm_Dto.Compile()

        Private Shared ReadOnly RndvScPaAu_Dto As Expression(Of Func(Of efm.RndvScPaAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE}
        Public Shared ReadOnly RndvScPaAu_DtoCompiled As Func(Of efm.RndvScPaAu, bli.Model.AttributeDTO) = RndvScPaAu_Dto.Compile()

        Private Shared ReadOnly RndvScPgAu_Dto As Expression(Of Func(Of efm.RndvScPgAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE}
        Public Shared ReadOnly RndvScPgAu_DtoCompiled As Func(Of efm.RndvScPgAu, bli.Model.AttributeDTO) = RndvScPgAu_Dto.Compile()

        Private Shared ReadOnly RndvScPg_FullDto As Expression(Of Func(Of efm.RndvScPg, bli.Model.ParameterGroupFullDTO)) =
            Function(aEntity) New bli.Model.ParameterGroupFullDTO With {
                .SampleId = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .ParameterProfileVersion = aEntity.PP_VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .ValueF = aEntity.VALUE_F,
                .ValueS = aEntity.VALUE_S,
                .Unit = aEntity.UNIT,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .Executor = aEntity.EXECUTOR,
                .PlannedExecutor = aEntity.PLANNED_EXECUTOR,
                .ManuallyEntered = aEntity.MANUALLY_ENTERED,
                .AssignDate = aEntity.ASSIGN_DATE,
                .AssignedBy = aEntity.ASSIGNED_BY,
                .ManuallyAdded = aEntity.MANUALLY_ADDED,
                .Format = aEntity.FORMAT,
                .ConfirmAssign = aEntity.CONFIRM_ASSIGN,
                .NeverCreateMethods = aEntity.NEVER_CREATE_METHODS,
                .Delay = aEntity.DELAY,
                .DelayUnits = aEntity.DELAY_UNIT,
                .Reanalysis = aEntity.REANALYSIS,
                .LastComment = aEntity.LAST_COMMENT,
                .ParameterGroupClass = aEntity.PG_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Status = aEntity.SS,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .CONTEXT = If(aEntity.CONTEXT, CType(Nothing, Decimal)),
                .CONTEXT_KEY1 = aEntity.CONTEXT_KEY1,
                .CONTEXT_KEY2 = aEntity.CONTEXT_KEY2,
                .CONTEXT_KEY3 = aEntity.CONTEXT_KEY3,
                .CONTEXT_KEY4 = aEntity.CONTEXT_KEY4,
                .CONTEXT_KEY5 = aEntity.CONTEXT_KEY5,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvScPg_FullDtoCompiled As Func(Of efm.RndvScPg, bli.Model.ParameterGroupFullDTO) = RndvScPg_FullDto.Compile()

        Public Shared ReadOnly RndvScPg_MxPgDto As Expression(Of Func(Of efm.RndvScPg, bli.Model.MixedParameterGroupDTO)) =
            Function(aEntity) New bli.Model.MixedParameterGroupDTO With {
                .Sample = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .ParameterProfileVersion = aEntity.PP_VERSION,
                .ConfirmAssign = aEntity.CONFIRM_ASSIGN,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC,
                .CONTEXT = If(aEntity.CONTEXT, CType(Nothing, Decimal)),
                .CONTEXT_KEY1 = aEntity.CONTEXT_KEY1,
                .CONTEXT_KEY2 = aEntity.CONTEXT_KEY2,
                .CONTEXT_KEY3 = aEntity.CONTEXT_KEY3,
                .CONTEXT_KEY4 = aEntity.CONTEXT_KEY4,
                .CONTEXT_KEY5 = aEntity.CONTEXT_KEY5,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .AccessRight = aEntity.AR}

        Private Shared ReadOnly RndvScMeAu_Dto As Expression(Of Func(Of efm.RndvScMeAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE}
        Public Shared ReadOnly RndvScMeAu_DtoCompiled As Func(Of efm.RndvScMeAu, bli.Model.AttributeDTO) = RndvScMeAu_Dto.Compile()

        Private Shared ReadOnly RndvScPa_MxDto As Expression(Of Func(Of efm.RndvScPa, bli.Model.MixedParameterDTO)) =
            Function(aEntity) New bli.Model.MixedParameterDTO With {
                .Sample = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC,
                .ParameterDefinitionVersion = aEntity.PR_VERSION,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvScPa_MxDtoCompiled As Func(Of efm.RndvScPa, bli.Model.MixedParameterDTO) = RndvScPa_MxDto.Compile()

        Public Shared ReadOnly RndvRScPa_HeaderDto As Expression(Of Func(Of efm.RndvRScPa, bli.Model.ParameterHeaderDTO)) =
            Function(aEntity) New bli.Model.ParameterHeaderDTO With {
                .SampleId = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE,
                .ConfirmUid = aEntity.CONFIRM_UID,
                .Description = aEntity.DESCRIPTION,
                .Executor = aEntity.EXECUTOR,
                .PlannedExecutor = aEntity.PLANNED_EXECUTOR,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ValueF = aEntity.VALUE_F,
                .ValueS = aEntity.VALUE_S,
                .ValidSpecsA = aEntity.VALID_SPECSA,
                .ValidSpecsB = aEntity.VALID_SPECSB,
                .ValidSpecsC = aEntity.VALID_SPECSC,
                .ValidLimitsA = aEntity.VALID_LIMITSA,
                .ValidLimitsB = aEntity.VALID_LIMITSB,
                .ValidLimitsC = aEntity.VALID_LIMITSC,
                .ValidTargetA = aEntity.VALID_TARGETA,
                .ValidTargetB = aEntity.VALID_TARGETB,
                .ValidTargetC = aEntity.VALID_TARGETC,
                .Unit = aEntity.UNIT,
                .AllowAnyMethod = aEntity.ALLOW_ANY_ME,
                .ManuallyEntered = aEntity.MANUALLY_ENTERED,
                .ManuallyAdded = aEntity.MANUALLY_ADDED,
                .AssignDate = aEntity.ASSIGN_DATE,
                .AssignedBy = aEntity.ASSIGNED_BY,
                .Format = aEntity.FORMAT,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Reanalysis = aEntity.REANALYSIS,
                .CalculationMethod = aEntity.CALC_METHOD,
                .LogHistory = aEntity.LOG_HS,
                .AlarmOrder = aEntity.ALARM_ORDER,
                .LastComment = aEntity.LAST_COMMENT,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS}

        Public Shared ReadOnly RndvScPa_FullDto As Expression(Of Func(Of efm.RndvScPa, bli.Model.ParameterFullDTO)) =
            Function(aEntity) New bli.Model.ParameterFullDTO With {
                .SampleId = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE,
                .ConfirmUid = aEntity.CONFIRM_UID,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .Executor = aEntity.EXECUTOR,
                .PlannedExecutor = aEntity.PLANNED_EXECUTOR,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ValueF = aEntity.VALUE_F,
                .ValueS = aEntity.VALUE_S,
                .ValidSpecsA = aEntity.VALID_SPECSA,
                .ValidSpecsB = aEntity.VALID_SPECSB,
                .ValidSpecsC = aEntity.VALID_SPECSC,
                .ValidLimitsA = aEntity.VALID_LIMITSA,
                .ValidLimitsB = aEntity.VALID_LIMITSB,
                .ValidLimitsC = aEntity.VALID_LIMITSC,
                .ValidTargetA = aEntity.VALID_TARGETA,
                .ValidTargetB = aEntity.VALID_TARGETB,
                .ValidTargetC = aEntity.VALID_TARGETC,
                .Unit = aEntity.UNIT,
                .AllowAnyMethod = aEntity.ALLOW_ANY_ME,
                .ManuallyEntered = aEntity.MANUALLY_ENTERED,
                .ManuallyAdded = aEntity.MANUALLY_ADDED,
                .AssignDate = aEntity.ASSIGN_DATE,
                .AssignedBy = aEntity.ASSIGNED_BY,
                .Format = aEntity.FORMAT,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Reanalysis = aEntity.REANALYSIS,
                .CalculationMethod = aEntity.CALC_METHOD,
                .LogHistory = aEntity.LOG_HS,
                .AlarmOrder = aEntity.ALARM_ORDER,
                .LastComment = aEntity.LAST_COMMENT,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvScPa_FullDtoCompiled As Func(Of efm.RndvScPa, bli.Model.ParameterFullDTO) = RndvScPa_FullDto.Compile()

        Private Shared ReadOnly RndvStIpAu_Dto As Expression(Of Func(Of efm.RndvStIpAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ}
        Public Shared ReadOnly RndvStIpAu_DtoCompiled As Func(Of efm.RndvStIpAu, bli.Model.AttributeDTO) = RndvStIpAu_Dto.Compile()

        Public Shared ReadOnly RndvSt_FullDto As Expression(Of Func(Of efm.RndvSt, bli.Model.SampleTypeFullDTO)) =
            Function(aEntity) New bli.Model.SampleTypeFullDTO With {
                .ID = aEntity.ST,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .IsTemplate = aEntity.IS_TEMPLATE,
                .ConfirmUserId = aEntity.CONFIRM_USERID,
                .ShelfLifeValue = aEntity.SHELF_LIFE_VAL,
                .ShelfLifeUnit = aEntity.SHELF_LIFE_UNIT,
                .FrequencyType = aEntity.FREQ_TP,
                .FrequencyValue = aEntity.FREQ_VAL,
                .FrequencyUnit = aEntity.FREQ_UNIT,
                .InvertFrequency = aEntity.INVERT_FREQ,
                .LastScheduled = aEntity.LAST_SCHED,
                .LastCount = aEntity.LAST_CNT,
                .LastValue = aEntity.LAST_VAL,
                .Priority = aEntity.PRIORITY,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .AllowAnyParameterProfile = aEntity.ALLOW_ANY_PP,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .SampleLifeCycleID = aEntity.SC_LC,
                .SampleLifeCycleVersion = aEntity.SC_LC_VERSION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .InheritGroupKey = aEntity.INHERIT_GK,
                .SampleTypeClass = aEntity.ST_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvSt_FullDtoCompiled As Func(Of efm.RndvSt, bli.Model.SampleTypeFullDTO) = RndvSt_FullDto.Compile()

        Private Shared ReadOnly RndvStSt_FullDto As Expression(Of Func(Of efm.RndvStSt, bli.SampleTypeSampleTypeFullDTO)) =
            Function(aEntity) New bli.SampleTypeSampleTypeFullDTO With {
                .ST = aEntity.ST,
                .Version = aEntity.VERSION,
                .ST_Child = aEntity.ST_CHILD,
                .ST_Child_Version = aEntity.ST_CHILD_VERSION,
                .Sequence = aEntity.SEQ,
                .Position = aEntity.POSITION,
                .Delay = aEntity.DELAY,
                .DelayUnit = aEntity.DELAY_UNIT,
                .FrequencyType = aEntity.FREQ_TP,
                .FrequencyValue = aEntity.FREQ_VAL,
                .FrequencyUnit = aEntity.FREQ_UNIT,
                .InvertFrequency = aEntity.INVERT_FREQ,
                .LastScheduled = aEntity.LAST_SCHED,
                .LastCount = aEntity.LAST_CNT,
                .LastValue = aEntity.LAST_VAL}
        Public Shared ReadOnly RndvStSt_FullDtoCompiled As Func(Of efm.RndvStSt, bli.SampleTypeSampleTypeFullDTO) = RndvStSt_FullDto.Compile()

        Public Shared ReadOnly RndvStyleDef_Dto As Expression(Of Func(Of efm.RndvStyleDef, bli.Model.StyleDto)) =
            Function(aEntity) New bli.Model.StyleDto With {
                .PropertyName = aEntity.PROP_NAME,
                .PropertyValue = aEntity.PROP_VALUE,
                .Sequence = aEntity.SEQ}

        Private Shared ReadOnly RndvStPpAu_Dto As Expression(Of Func(Of efm.RndvStPpAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ,
                .CONTEXT = aEntity.CONTEXT,
                .CONTEXT_KEY1 = aEntity.CONTEXT_KEY1,
                .CONTEXT_KEY2 = aEntity.CONTEXT_KEY2,
                .CONTEXT_KEY3 = aEntity.CONTEXT_KEY3,
                .CONTEXT_KEY4 = aEntity.CONTEXT_KEY4,
                .CONTEXT_KEY5 = aEntity.CONTEXT_KEY5}
        Public Shared ReadOnly RndvStPpAu_DtoCompiled As Func(Of efm.RndvStPpAu, bli.Model.AttributeDTO) = RndvStPpAu_Dto.Compile()

        Public Shared ReadOnly RndvSt_KeysDto As Expression(Of Func(Of efm.RndvSt, bli.Model.SampleTypeKeysDTO)) =
            Function(aEntity) New bli.Model.SampleTypeKeysDTO With {
                .ID = aEntity.ST,
                .Version = aEntity.VERSION,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC}

        Private Shared ReadOnly RndvSchAu_Dto As Expression(Of Func(Of efm.RndvSchAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvSchAu_DtoCompiled As Func(Of efm.RndvSchAu, bli.Model.AttributeDTO) = RndvSchAu_Dto.Compile()

        Public Shared ReadOnly RndvSch_FullDto As Expression(Of Func(Of efm.RndvSch, bli.Model.SchedulerFullDTO)) =
            Function(aEntity) New bli.Model.SchedulerFullDTO With {
                .ID = aEntity.SCH,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .CreationDate = aEntity.CREATION_DATE,
                .CreatedBy = aEntity.CREATED_BY,
                .SchedulerGroup = aEntity.SCH_GROUP,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvScht_Dto As Expression(Of Func(Of efm.RndvScht, bli.Model.SchedulerTemplateFullDTO)) =
            Function(aEntity) New bli.Model.SchedulerTemplateFullDTO With {
                .ID = aEntity.SCHT,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .SchedulerLifeCycleID = aEntity.SCH_LC,
                .SchedulerLifeCycleVersion = aEntity.SCH_LC_VERSION,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvScht_FullDto As Expression(Of Func(Of efm.RndvScht, bli.Model.SchedulerTemplateFullDTO)) =
            Function(aEntity) New bli.Model.SchedulerTemplateFullDTO With {
                .ID = aEntity.SCHT,
                .ObjectVersion = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .SchedulerLifeCycleID = aEntity.SCH_LC,
                .SchedulerLifeCycleVersion = aEntity.SCH_LC_VERSION,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvSd_FullDto As Expression(Of Func(Of efm.RndvSd, bli.Model.StudyFullDTO)) =
            Function(aEntity) New bli.Model.StudyFullDTO With {
                .ID = aEntity.SD,
                .Protocol = aEntity.PT,
                .ProtocolShortDescription = aEntity.PT_SHORT_DESC,
                .ProtocolVersion = aEntity.PT_VERSION,
                .Description = aEntity.DESCRIPTION,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .Responsible = aEntity.RESPONSIBLE,
                .LabelFormat = aEntity.LABEL_FORMAT,
                .CreationDate = aEntity.CREATION_DATE,
                .CreatedBy = aEntity.CREATED_BY,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .LastComment = aEntity.LAST_COMMENT,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LogHistory = aEntity.LOG_HS,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvTk_HeaderDto As Expression(Of Func(Of efm.RndvTk, bli.Model.TaskDefinitionHeaderDTO)) =
            Function(aEntity) New bli.Model.TaskDefinitionHeaderDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .ID = aEntity.TK,
                .ObjectVersion = aEntity.VERSION,
                .Description = aEntity.DESCRIPTION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LogHistory = aEntity.LOG_HS,
                .UserId = aEntity.US}

        Public Shared ReadOnly RndvTkList_Dto As Expression(Of Func(Of efm.RndvMyTkList, bli.Model.TaskKeyDTO)) =
            Function(aEntity) New bli.Model.TaskKeyDTO With {
                .Version = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .ColumnID = aEntity.COL_ID,
                .ColumnType = aEntity.COL_TP,
                .DefaultValue = aEntity.DEF_VAL,
                .Operator = aEntity.OPERAT,
                .ValueListType = aEntity.VALUE_LIST_TP,
                .Sequence = aEntity.SEQ,
                .OrderNumber = aEntity.ORDER_NR}

        Public Shared ReadOnly RndvTkDetails_Dto As Expression(Of Func(Of efm.RndvTkDetails, bli.Model.TaskKeyDTO)) =
            Function(aEntity) New bli.Model.TaskKeyDTO With {
                .Version = aEntity.VERSION,
                .ColumnID = aEntity.COL_ID,
                .ColumnType = aEntity.COL_TP,
                .DefaultValue = aEntity.DEF_VAL,
                .Operator = aEntity.OPERAT,
                .ValueListType = aEntity.VALUE_LIST_TP,
                .Sequence = aEntity.SEQ,
                .OrderNumber = aEntity.ORDER_NR}

        Public Shared ReadOnly RndvUpFa_Dto As Expression(Of Func(Of efm.RndvUpFa, bli.Model.FunctionalAccessRightDTO)) =
            Function(aEntity) New bli.Model.FunctionalAccessRightDTO With {
                .Application = aEntity.APPLIC,
                .Feature = aEntity.FEATURE,
                .Topic = aEntity.TOPIC,
                .FunctionalAccess = aEntity.FA}

        Public Shared ReadOnly RndvUp_Dto As Expression(Of Func(Of efm.RndvUp, bli.Model.UserProfileHeaderDTO)) =
            Function(aEntity) New bli.Model.UserProfileHeaderDTO With {
                .ID = aEntity.UP,
                .Version = aEntity.VERSION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .DefineMenu = aEntity.DEFINE_MENU,
                .Language = aEntity.LANGUAGE,
                .LastComment = aEntity.LAST_COMMENT,
                .UserProfileClass = aEntity.UP_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .AllowModify = aEntity.ALLOW_MODIFY}

        Private Shared ReadOnly RndvTk_Dto As Expression(Of Func(Of efm.RndvTk, bli.Model.TaskDefinitionHeaderDTO)) =
            Function(aEntity) New bli.Model.TaskDefinitionHeaderDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .ID = aEntity.TK,
                .ObjectVersion = aEntity.VERSION,
                .Description = aEntity.DESCRIPTION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LogHistory = aEntity.LOG_HS,
                .UserId = aEntity.US}
        Public Shared ReadOnly RndvTk_DtoCompiled As Func(Of efm.RndvTk, bli.Model.TaskDefinitionHeaderDTO) = RndvTk_Dto.Compile()

        Private Shared ReadOnly RndvWfIcAu_Dto As Expression(Of Func(Of efm.RndvWfIcAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvWfIcAu_DtoCompiled As Func(Of efm.RndvWfIcAu, bli.Model.AttributeDTO) = RndvWfIcAu_Dto.Compile()

        Private Shared ReadOnly RndvScMe_Dto As Expression(Of Func(Of efm.RndvScMe, bli.Model.MethodHeaderDTO)) =
            Function(aEntity) New bli.Model.MethodHeaderDTO With {
                .SampleId = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE,
                .MethodNode = aEntity.MENODE,
                .ID = aEntity.ME,
                .ShortDescription = aEntity.SHORT_DESC,
                .Reanalysis = aEntity.REANALYSIS,
                .Description = aEntity.DESCRIPTION,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .ValueF = aEntity.VALUE_F,
                .ValueS = aEntity.VALUE_S,
                .Equipment = aEntity.EQ,
                .EquipmentVersion = aEntity.EQ_VERSION,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .ConfirmComplete = aEntity.CONFIRM_COMPLETE,
                .ManuallyEntered = aEntity.MANUALLY_ENTERED,
                .ManuallyAdded = aEntity.MANUALLY_ADDED,
                .AllowAdd = aEntity.ALLOW_ADD,
                .Calibration = aEntity.CALIBRATION,
                .LogHistory = aEntity.LOG_HS,
                .AssignDate = aEntity.ASSIGN_DATE,
                .AssignedBy = aEntity.ASSIGNED_BY,
                .Executor = aEntity.EXECUTOR,
                .PlannedExecutor = aEntity.PLANNED_EXECUTOR,
                .LastComment = aEntity.LAST_COMMENT,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvScMe_DtoCompiled As Func(Of efm.RndvScMe, bli.Model.MethodHeaderDTO) = RndvScMe_Dto.Compile()

        ''' <summary>
        ''' The same columns as RndvScMe_Dto, as the full DTO the sample method worklist pages through.
        ''' </summary>
        Public Shared ReadOnly RndvScMe_FullDto As Expression(Of Func(Of efm.RndvScMe, bli.Model.MethodFullDTO)) =
            Function(aEntity) New bli.Model.MethodFullDTO With {
                .SampleId = aEntity.SC,
                .ParameterGroup = aEntity.PG,
                .ParameterGroupNode = aEntity.PGNODE,
                .Parameter = aEntity.PA,
                .ParameterNode = aEntity.PANODE,
                .MethodNode = aEntity.MENODE,
                .ID = aEntity.ME,
                .ShortDescription = aEntity.SHORT_DESC,
                .Reanalysis = aEntity.REANALYSIS,
                .Description = aEntity.DESCRIPTION,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .ValueF = aEntity.VALUE_F,
                .ValueS = aEntity.VALUE_S,
                .Equipment = aEntity.EQ,
                .EquipmentVersion = aEntity.EQ_VERSION,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .ConfirmComplete = aEntity.CONFIRM_COMPLETE,
                .ManuallyEntered = aEntity.MANUALLY_ENTERED,
                .ManuallyAdded = aEntity.MANUALLY_ADDED,
                .AllowAdd = aEntity.ALLOW_ADD,
                .Calibration = aEntity.CALIBRATION,
                .LogHistory = aEntity.LOG_HS,
                .AssignDate = aEntity.ASSIGN_DATE,
                .AssignedBy = aEntity.ASSIGNED_BY,
                .Executor = aEntity.EXECUTOR,
                .PlannedExecutor = aEntity.PLANNED_EXECUTOR,
                .LastComment = aEntity.LAST_COMMENT,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvWfTp_HeaderDto As Expression(Of Func(Of efm.RndvWfTp, bli.Model.WorkflowTemplateHeaderDTO)) =
            Function(aEntity) New bli.Model.WorkflowTemplateHeaderDTO With {
                .ID = aEntity.WF_TP,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Private Shared ReadOnly RndvWfTpIpAu_Dto As Expression(Of Func(Of efm.RndvWfTpIpAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ}
        Public Shared ReadOnly RndvWfTpIpAu_DtoCompiled As Func(Of efm.RndvWfTpIpAu, bli.Model.AttributeDTO) = RndvWfTpIpAu_Dto.Compile()

        Public Shared ReadOnly RndvWfTp_FullDto As Expression(Of Func(Of efm.RndvWfTp, bli.Model.WorkflowTemplateFullDTO)) =
            Function(aEntity) New bli.Model.WorkflowTemplateFullDTO With {
                .ID = aEntity.WF_TP,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvWfTp_FullDtoCompiled As Func(Of efm.RndvWfTp, bli.Model.WorkflowTemplateFullDTO) = RndvWfTp_FullDto.Compile()

        Private Shared ReadOnly RndvWsAu_Dto As Expression(Of Func(Of efm.RndvWsAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvWsAu_DtoCompiled As Func(Of efm.RndvWsAu, bli.Model.AttributeDTO) = RndvWsAu_Dto.Compile()

        Private Shared ReadOnly RndvWsIcAu_Dto As Expression(Of Func(Of efm.RndvWsIcAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvWsIcAu_DtoCompiled As Func(Of efm.RndvWsIcAu, bli.Model.AttributeDTO) = RndvWsIcAu_Dto.Compile()

        Public Shared ReadOnly RndvWsIc_FullDTO As Expression(Of Func(Of efm.RndvWsIc, bli.Model.InfoCardFullDTO)) =
            Function(aEntity) New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsManuallyAdded = aEntity.MANUALLY_ADDED,
                .InfoCardClass = aEntity.IC_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE}

        Public Shared ReadOnly RndvWsIc_Dto As Expression(Of Func(Of efm.RndvWsIc, bli.Model.InfoCardFullDTO)) =
            Function(aEntity) New bli.Model.InfoCardFullDTO With {
                .ID = aEntity.IC,
                .InfoProfileVersion = aEntity.IP_VERSION,
                .Description = aEntity.DESCRIPTION,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsHidden = aEntity.HIDDEN,
                .IsManuallyAdded = aEntity.MANUALLY_ADDED,
                .InfoCardClass = aEntity.IC_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .AccessRight = aEntity.AR,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .FrequencyType = aEntity.FREQ_TP,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE}

        Private Shared ReadOnly RndvWsIi_Dto As Expression(Of Func(Of efm.RndvWsIi, bli.Model.InfoFieldFullDTO)) =
            Function(aEntity) New bli.Model.InfoFieldFullDTO With {
                .InfoCard = aEntity.IC,
                .ID = aEntity.II,
                .PositionX = aEntity.POS_X,
                .PositionY = aEntity.POS_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .CalculationFormula = aEntity.CALC_FORMULA,
                .Identifier = aEntity.IDENTIFIER,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvWsIi_DtoCompiled As Func(Of efm.RndvWsIi, bli.Model.InfoFieldFullDTO) = RndvWsIi_Dto.Compile()

        Public Shared ReadOnly RndvWsIi_FullDto As Expression(Of Func(Of efm.RndvWsIi, bli.Model.InfoFieldFullDTO)) =
            Function(aEntity) New bli.Model.InfoFieldFullDTO With {
                .InfoCard = aEntity.IC,
                .ID = aEntity.II,
                .PositionX = aEntity.POS_X,
                .PositionY = aEntity.POS_Y,
                .IsProtected = aEntity.IS_PROTECTED,
                .IsMandatory = aEntity.MANDATORY,
                .IsHidden = aEntity.HIDDEN,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .LifecycleVersion = aEntity.LC_VERSION,
                .CommentRequired = aEntity.COMMENT_REQUIRED,
                .CalculationFormula = aEntity.CALC_FORMULA,
                .Identifier = aEntity.IDENTIFIER,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .RadioButtonGroup = aEntity.RADIO_BUTTON_GROUP,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvWs_FullDto As Expression(Of Func(Of efm.RndvWs, bli.Model.WorksheetFullDTO)) =
            Function(aEntity) New bli.Model.WorksheetFullDTO With {
                .ID = aEntity.WS,
                .Description = aEntity.DESCRIPTION,
                .CreationDate = aEntity.CREATION_DATE,
                .CreatedBy = aEntity.CREATED_BY,
                .ExecutionStartDate = aEntity.EXEC_START_DATE,
                .ExecutionEndDate = aEntity.EXEC_END_DATE,
                .DueDate = aEntity.DUE_DATE,
                .Priority = aEntity.PRIORITY,
                .Date1 = aEntity.DATE1,
                .Date2 = aEntity.DATE2,
                .Date3 = aEntity.DATE3,
                .Date4 = aEntity.DATE4,
                .Date5 = aEntity.DATE5,
                .Responsible = aEntity.RESPONSIBLE,
                .SampleCounter = aEntity.SC_COUNTER,
                .MinRows = aEntity.MIN_ROWS,
                .MaxRows = aEntity.MAX_ROWS,
                .Complete = aEntity.COMPLETE,
                .ValidationCF = aEntity.VALID_CF,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .LastComment = aEntity.LAST_COMMENT,
                .WorksheetClass = aEntity.WS_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .Status = aEntity.SS,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Public Shared ReadOnly RndvWt_HeaderDto As Expression(Of Func(Of efm.RndvWt, bli.Model.WorksheetTypeHeaderDTO)) =
            Function(aEntity) New bli.Model.WorksheetTypeHeaderDTO With {
                .ID = aEntity.WT,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .MinRows = aEntity.MIN_ROWS,
                .MaxRows = aEntity.MAX_ROWS,
                .WorksheetLifeCycle = aEntity.WS_LC,
                .WorksheetLifeCycleVersion = aEntity.WS_LC_VERSION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .WorksheetTypeClass = aEntity.WT_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .WorksheetLayout = aEntity.WS_LY,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}

        Private Shared ReadOnly RndvWtIpAu_Dto As Expression(Of Func(Of efm.RndvWtIpAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .Sequence = aEntity.SEQ}
        Public Shared ReadOnly RndvWtIpAu_DtoCompiled As Func(Of efm.RndvWtIpAu, bli.Model.AttributeDTO) = RndvWtIpAu_Dto.Compile()

        Public Shared ReadOnly RndvWt_FullDto As Expression(Of Func(Of efm.RndvWt, bli.Model.WorksheetTypeFullDTO)) =
            Function(aEntity) New bli.Model.WorksheetTypeFullDTO With {
                .ID = aEntity.WT,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .Description = aEntity.DESCRIPTION,
                .DescriptionDocument = aEntity.DESCR_DOC,
                .DescriptionDocumentVersion = aEntity.DESCR_DOC_VERSION,
                .MinRows = aEntity.MIN_ROWS,
                .MaxRows = aEntity.MAX_ROWS,
                .WorksheetLifeCycle = aEntity.WS_LC,
                .WorksheetLifeCycleVersion = aEntity.WS_LC_VERSION,
                .InheritAttribute = aEntity.INHERIT_AU,
                .WorksheetTypeClass = aEntity.WT_CLASS,
                .LogHistory = aEntity.LOG_HS,
                .LifecycleVersion = aEntity.LC_VERSION,
                .AllowAnyInfoProfile = aEntity.ALLOW_ANY_IP,
                .WorksheetLayout = aEntity.WS_LY,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .Status = aEntity.SS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .AccessRight = aEntity.AR}
        Public Shared ReadOnly RndvWt_FullDtoCompiled As Func(Of efm.RndvWt, bli.Model.WorksheetTypeFullDTO) = RndvWt_FullDto.Compile()

        Public Shared ReadOnly RndvWp_Dto As Expression(Of Func(Of efm.RndvWp, bli.Model.WorkspaceHeaderDTO)) =
            Function(aEntity) New bli.Model.WorkspaceHeaderDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .CreatedBy = aEntity.CREATED_BY,
                .ID = aEntity.WP,
                .LogHistory = aEntity.LOG_HS,
                .LifeCycle = aEntity.LC,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .LifecycleVersion = aEntity.LC_VERSION,
                .Status = aEntity.SS,
                .AccessRight = aEntity.AR}

        Private Shared ReadOnly RndvFmFavorite_FullDto As Expression(Of Func(Of efm.RndvFmFavorite, bli.FormulationFavoriteDTO)) =
            Function(aEntity) New bli.FormulationFavoriteDTO With {
                .MaterialID = aEntity.MAT,
                .ItemID = aEntity.ITEM,
                .Type = aEntity.TYPE,
                .Title = aEntity.TITLE,
                .FieldTitle = aEntity.FIELD_TITLE,
                .Key = aEntity.KEY,
                .AsGauger = aEntity.AS_GAUGER,
                .Min = aEntity.MIN,
                .Max = aEntity.MAX,
                .LogHistory = aEntity.LOG_HS}
        Public Shared ReadOnly RndvFmFavorite_FullDtoCompiled As Func(Of efm.RndvFmFavorite, bli.FormulationFavoriteDTO) = RndvFmFavorite_FullDto.Compile()

        Private Shared ReadOnly RndvFtFavorite_FullDto As Expression(Of Func(Of efm.RndvFtFavorite, bli.FormulationFavoriteDTO)) =
            Function(aEntity) New bli.FormulationFavoriteDTO With {
                .MaterialID = aEntity.MAT,
                .ItemID = aEntity.ITEM,
                .Type = aEntity.TYPE,
                .Title = aEntity.TITLE,
                .FieldTitle = aEntity.FIELD_TITLE,
                .Key = aEntity.KEY,
                .AsGauger = aEntity.AS_GAUGER,
                .Min = aEntity.MIN,
                .Max = aEntity.MAX}
        Public Shared ReadOnly RndvFtFavorite_FullDtoCompiled As Func(Of efm.RndvFtFavorite, bli.FormulationFavoriteDTO) = RndvFtFavorite_FullDto.Compile()

        Private Shared ReadOnly RndvFmMat_FullDto As Expression(Of Func(Of efm.RndvFmMat, bli.FWB.Model.FormulationMaterialDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationMaterialDTO With {
                .Request = aEntity.RQ,
                .Order = aEntity.ORDER,
                .Level = aEntity.LEVEL,
                .MaterialValue = aEntity.MATERIAL_VALUE,
                .Description = aEntity.DESCRIPTION,
                .Quantity = aEntity.QUANTITY,
                .RescaledQuantity = aEntity.RESCALED_QTY,
                .RelativeQuantity = aEntity.RELATIVE_QTY,
                .RolledupQuantity = aEntity.ROLLEDUP_QTY,
                .Unit = aEntity.UNIT,
                .IsMakeUp = aEntity.IS_MAKEUP,
                .IsPinned = aEntity.IS_PINNED,
                .ItemChanged = aEntity.ITEM_CHANGED,
                .LogHistory = aEntity.LOG_HS}
        Public Shared ReadOnly RndvFmMat_FullDtoCompiled As Func(Of efm.RndvFmMat, bli.FWB.Model.FormulationMaterialDTO) = RndvFmMat_FullDto.Compile()

        Private Shared ReadOnly RndvFmPs_FullDto As Expression(Of Func(Of efm.RndvFmPs, bli.FWB.Model.FormulationParameterDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationParameterDTO With {
                .Header = aEntity.HEADER,
                .InfoCard = aEntity.IC,
                .InfoCardNode = aEntity.ICNODE,
                .InfoFieldNode = aEntity.IINODE,
                .Request = aEntity.RQ,
                .ShortDescription = aEntity.SHORT_DESCRIPTION,
                .Quantity = aEntity.QUANTITY,
                .ContributedQuantity = aEntity.CONTRIBUTED_QUANTITY,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .LogHistory = aEntity.LOG_HS}
        Public Shared ReadOnly RndvFmPs_FullDtoCompiled As Func(Of efm.RndvFmPs, bli.FWB.Model.FormulationParameterDTO) = RndvFmPs_FullDto.Compile()

        Private Shared ReadOnly RndvFmCPs_FullDto As Expression(Of Func(Of efm.RndvFmCPs, bli.FWB.Model.FormulationCalculatedParameterDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationCalculatedParameterDTO With {
                .ValueS = aEntity.VALUE_S,
                .Request = aEntity.RQ,
                .ShortDescription = aEntity.SHORT_DESCRIPTION,
                .Quantity = aEntity.QUANTITY,
                .ContributedQuantity = aEntity.CONTRIBUTED_QUANTITY,
                .Unit = aEntity.UNIT,
                .Format = aEntity.FORMAT,
                .LogHistory = aEntity.LOG_HS}
        Public Shared ReadOnly RndvFmCPs_FullDtoCompiled As Func(Of efm.RndvFmCPs, bli.FWB.Model.FormulationCalculatedParameterDTO) = RndvFmCPs_FullDto.Compile()

        Private Shared ReadOnly RndvFmMatAu_FullDto As Expression(Of Func(Of efm.RndvFmMatAu, bli.FWB.Model.FormulationAttributeDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationAttributeDTO With {
                .Request = aEntity.RQ,
                .AttributeId = aEntity.AU,
                .AttributeVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE,
                .LogHistory = aEntity.LOG_HS,
                .Type = aEntity.TYPE}
        Public Shared ReadOnly RndvFmMatAu_FullDtoCompiled As Func(Of efm.RndvFmMatAu, bli.FWB.Model.FormulationAttributeDTO) = RndvFmMatAu_FullDto.Compile()

        Private Shared ReadOnly RndvFmLy_FullDto As Expression(Of Func(Of efm.RndvFmLy, bli.FWB.Model.FormulationLayoutDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationLayoutDTO With {
                .Request = aEntity.RQ,
                .Layout = aEntity.LY,
                .LayoutVersion = aEntity.LY_VERSION,
                .LayoutType = aEntity.LY_TP}
        Public Shared ReadOnly RndvFmLy_FullDtoCompiled As Func(Of efm.RndvFmLy, bli.FWB.Model.FormulationLayoutDTO) = RndvFmLy_FullDto.Compile()

        Private Shared ReadOnly RndvFtLy_FullDto As Expression(Of Func(Of efm.RndvFtLy, bli.FWB.Model.AssignedFormulationTypeLayoutDTO)) =
            Function(aEntity) New bli.FWB.Model.AssignedFormulationTypeLayoutDTO With {
                .RT = aEntity.RT,
                .RT_Version = aEntity.RT_VERSION,
                .LY = aEntity.LY,
                .LY_Version = aEntity.LY_VERSION,
                .LayoutType = aEntity.LY_TP}
        Public Shared ReadOnly RndvFtLy_FullDtoCompiled As Func(Of efm.RndvFtLy, bli.FWB.Model.AssignedFormulationTypeLayoutDTO) = RndvFtLy_FullDto.Compile()

        Private Shared ReadOnly RndvFmLyDetails_FullDto As Expression(Of Func(Of efm.RndvFmLyDetails, bli.FWB.Model.FormulationLayoutDetailDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationLayoutDetailDTO With {
                .Request = aEntity.RQ,
                .Layout = aEntity.LY,
                .LayoutVersion = aEntity.LY_VERSION,
                .Sequence = aEntity.SEQ,
                .ColumnID = aEntity.COL_ID,
                .ColumnType = aEntity.COL_TP,
                .ColumnLength = aEntity.COL_LEN,
                .ColumnOrder = aEntity.COL_ORDER,
                .ColumnAscending = aEntity.COL_ASC,
                .ColumnAlignmentHeader = aEntity.COL_ALIGNMENT_HEADER,
                .ColumnAlignment = aEntity.COL_ALIGNMENT,
                .ColumnHidden = aEntity.COL_HIDDEN,
                .ColumnProtected = aEntity.COL_PROTECTED,
                .ColumnFrozen = aEntity.COL_FROZEN,
                .ColumnResizable = aEntity.COL_RESIZABLE,
                .ColumnFilterable = aEntity.COL_FILTER,
                .DisplayFormat = aEntity.DISP_FORMAT,
                .DisplayStyle = aEntity.DISP_STYLE,
                .DisplayTitle = aEntity.DISP_TITLE,
                .DisplayWidth = aEntity.DISP_WIDTH,
                .LogHistory = aEntity.LOG_HS,
                .DefaultFormula = aEntity.DEFAULT_FORMULA}
        Public Shared ReadOnly RndvFmLyDetails_FullDtoCompiled As Func(Of efm.RndvFmLyDetails, bli.FWB.Model.FormulationLayoutDetailDTO) = RndvFmLyDetails_FullDto.Compile()

        Public Shared ReadOnly RndvLyDetailsCPs_FullDto As Expression(Of Func(Of efm.RndvLyDetailsCPs, bli.FWB.Model.FormulationLayoutDetailFormulaDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationLayoutDetailFormulaDTO With {
                .Layout = aEntity.LY,
                .LayoutVersion = aEntity.LY_VERSION,
                .Sequence = aEntity.SEQ}
        Public Shared ReadOnly RndvLyDetailsCPs_FullDtoCompiled As Func(Of efm.RndvLyDetailsCPs, bli.FWB.Model.FormulationLayoutDetailFormulaDTO) = RndvLyDetailsCPs_FullDto.Compile()

        Public Shared ReadOnly RndvFbSheet_Dto As Expression(Of Func(Of efm.RndvFbSheet, bli.FWB.Model.FormulationBuilderDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationBuilderDTO With {
                .Id = aEntity.SH,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .CreatedOn = aEntity.CREATED_ON}

        Public Shared ReadOnly RndvAl_Dto As Expression(Of Func(Of efm.RndvAl, bli.Belmebex.Model.AllergenDTO)) =
            Function(aEntity) New bli.Belmebex.Model.AllergenDTO With {
                .ID = aEntity.AL,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .LifecycleVersion = aEntity.LC_VERSION,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS}

        Public Shared ReadOnly RndvComp_HeaderDto As Expression(Of Func(Of efm.RndvComp, bli.Belmebex.Model.ComponentHeaderDTO)) =
            Function(aEntity) New bli.Belmebex.Model.ComponentHeaderDTO With {
                .ID = aEntity.ID,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .LifecycleVersion = aEntity.LC_VERSION,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .Declared = aEntity.DECLARED,
                .ReconstitutionFactor = aEntity.REC_FACTOR,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS}

        Public Shared ReadOnly RndvFn_Dto As Expression(Of Func(Of efm.RndvFn, bli.Belmebex.Model.ComponentFunctionDTO)) =
            Function(aEntity) New bli.Belmebex.Model.ComponentFunctionDTO With {
                .ID = aEntity.FN,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .LifecycleVersion = aEntity.LC_VERSION,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS}

        Public Shared ReadOnly RndvGr_Dto As Expression(Of Func(Of efm.RndvGr, bli.Belmebex.Model.ComponentGroupDTO)) =
            Function(aEntity) New bli.Belmebex.Model.ComponentGroupDTO With {
                .ID = aEntity.GR,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .LifecycleVersion = aEntity.LC_VERSION,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS}

        Public Shared ReadOnly RndvReg_Dto As Expression(Of Func(Of efm.RndvReg, bli.Belmebex.Model.RegulationDTO)) =
            Function(aEntity) New bli.Belmebex.Model.RegulationDTO With {
                .ID = aEntity.REG,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS}

        Public Shared ReadOnly RndvSyn_Dto As Expression(Of Func(Of efm.RndvSyn, bli.Belmebex.Model.SynonymHeaderDTO)) =
            Function(aEntity) New bli.Belmebex.Model.SynonymHeaderDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .LifecycleVersion = aEntity.LC_VERSION,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS}

        Public Shared ReadOnly RndvSpIiPpsgAu_Dto As Expression(Of Func(Of efm.RndvSpIiPpsgAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION}

        Public Shared ReadOnly RndvSpIiComp_HeaderInfoToFullDto As Expression(Of Func(Of efm.RndvSpIiComp, bli.Belmebex.Model.ComponentFullDTO)) =
            Function(aEntity) New bli.Belmebex.Model.ComponentFullDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .Quantity = aEntity.QUANTITY,
                .ShowPercent = aEntity.SHOW_PERCENT,
                .Description = aEntity.DESCRIPTION,
                .ParentIdentifier = aEntity.PARENT_IDENTIFIER,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .Declared = aEntity.DECLARED,
                .ReconstitutionFactor = aEntity.REC_FACTOR,
                .GroupName = aEntity.GROUP_NAME,
                .FunctionName = aEntity.FUNCTION_NAME,
                .LogHistory = aEntity.LOG_HS}

        Public Shared Function RndvComp_HeaderInfoToFullDto(aEntity As efm.RndvComp) As bli.Belmebex.Model.ComponentFullDTO
            Return New bli.Belmebex.Model.ComponentFullDTO With {
                .ID = aEntity.ID,
                .ObjectVersion = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .LifecycleVersion = aEntity.LC_VERSION,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .Declared = aEntity.DECLARED,
                .ReconstitutionFactor = aEntity.REC_FACTOR,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS}
        End Function

        Private Shared ReadOnly RndvSpSp_Dto As Expression(Of Func(Of efm.RndvSpSp, bli.Belmebex.Model.AssignedSpecificationDTO)) =
            Function(aEntity) New bli.Belmebex.Model.AssignedSpecificationDTO With {
                .ID = aEntity.SP}
        Public Shared ReadOnly RndvSpSp_DtoCompiled As Func(Of efm.RndvSpSp, bli.Belmebex.Model.AssignedSpecificationDTO) = RndvSpSp_Dto.Compile()

        Private Shared ReadOnly RndvSpIcAu_Dto As Expression(Of Func(Of efm.RndvSpIcAu, bli.Model.AttributeDTO)) =
            Function(aEntity) New bli.Model.AttributeDTO With {
                .ID = aEntity.AU,
                .ObjectVersion = aEntity.AU_VERSION,
                .Value = aEntity.VALUE}
        Public Shared ReadOnly RndvSpIcAu_DtoCompiled As Func(Of efm.RndvSpIcAu, bli.Model.AttributeDTO) = RndvSpIcAu_Dto.Compile()

        Public Shared ReadOnly RndvStype_Dto As Expression(Of Func(Of efm.RndvStype, bli.Belmebex.Model.SpecificationTypeDTO)) =
            Function(aEntity) New bli.Belmebex.Model.SpecificationTypeDTO With {
                .ID = aEntity.STYPE,
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .EffectiveFrom = aEntity.EFFECTIVE_FROM,
                .EffectiveTill = aEntity.EFFECTIVE_TILL,
                .LogHistory = aEntity.LOG_HS,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .RelevantToRegulatoryRollUp = aEntity.RELEVANT_TO_REG_ROLLUP,
                .LifecycleVersion = aEntity.LC_VERSION,
                .LifeCycle = aEntity.LC,
                .Status = aEntity.SS,
                .Active = aEntity.ACTIVE,
                .AllowModify = aEntity.ALLOW_MODIFY}

        Public Shared ReadOnly RndvUnit_Dto As Expression(Of Func(Of efm.RndvUnit, bli.Belmebex.Model.UnitDTO)) =
            Function(aEntity) New bli.Belmebex.Model.UnitDTO With {
                .Unit = aEntity.UNIT,
                .UnitType = aEntity.UNIT_TP,
                .ConversionFactor = aEntity.CONV_FACTOR,
                .LogHistory = aEntity.LOG_HS}

        Public Shared Function Map(aSource As Global.RnD.Common.Model.ActionBarButtons.ActionBarButtonMetadata, aTarget As bli.Model.ActionBarButtonMetadataDTO) As bli.Model.ActionBarButtonMetadataDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ActionBarButtonMetadataDTO()
            aTarget.IconClass = aSource.IconClass
            aTarget.Description = aSource.Description
            aTarget.Position = aSource.Position
            aTarget.DropdownIdentifier = aSource.DropdownIdentifier
            aTarget.DropdownIconClass = aSource.DropdownIconClass
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Belmebex.Model.AllergenDTO, aTarget As efm.RndvAl) As efm.RndvAl
            If aTarget Is Nothing Then aTarget = New efm.RndvAl()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.AL = aSource.ID.GetValueOrDefault()
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.AttributeDTO, aTarget As efm.RndvAu) As efm.RndvAu
            If aTarget Is Nothing Then aTarget = New efm.RndvAu()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.DEFAULT_VALUE = aSource.DefaultValue
            aTarget.VALUE = aSource.Value
            aTarget.AU = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.VALUE_LIST_TP = aSource.ValueListType
            aTarget.UNIT = aSource.Unit
            aTarget.FORMAT = aSource.Format
            aTarget.RUN_MODE = aSource.RunMode
            aTarget.SERVICE = aSource.Service
            aTarget.CF_VALUE = aSource.CfValue
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.SINGLE_VALUED = aSource.IsSingleValued
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.COMMENT_REQUIRED = aSource.CommentRequired
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.AttributeDTO, aTarget As efm.RndvBomItemAu) As efm.RndvBomItemAu
            If aTarget Is Nothing Then aTarget = New efm.RndvBomItemAu()
            aTarget.VALUE = aSource.Value
            aTarget.AU = aSource.ID.GetValueOrDefault()
            aTarget.AU_VERSION = aSource.ObjectVersion.GetValueOrDefault()
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.BomHeaderLayoutDetailDTO, aTarget As efm.RndvLyBomHeaderDetails) As efm.RndvLyBomHeaderDetails
            If aTarget Is Nothing Then aTarget = New efm.RndvLyBomHeaderDetails()
            aTarget.DISP_TITLE = aSource.DisplayTitle
            aTarget.LY = aSource.Layout
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.COL_ID = aSource.ColumnID
            aTarget.COL_TP = aSource.ColumnType
            aTarget.COL_LEN = aSource.ColumnLength
            aTarget.DISP_STYLE = aSource.DisplayStyle
            aTarget.DISP_WIDTH = aSource.DisplayWidth.GetValueOrDefault()
            aTarget.DISP_FORMAT = aSource.DisplayFormat
            aTarget.COL_ORDER = aSource.ColumnOrder
            aTarget.COL_ASC = aSource.ColumnAscending
            aTarget.COL_ALIGNMENT_HEADER = aSource.ColumnAlignmentHeader
            aTarget.COL_ALIGNMENT = aSource.ColumnAlignment
            aTarget.COL_HIDDEN = aSource.ColumnHidden
            aTarget.COL_PROTECTED = aSource.ColumnProtected
            aTarget.COL_FROZEN = aSource.ColumnFrozen
            aTarget.COL_RESIZABLE = aSource.ColumnResizable
            aTarget.COL_FILTER = aSource.ColumnFilterable
            aTarget.POS_X = aSource.POS_X
            aTarget.POS_Y = aSource.POS_Y
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ChartTypeFullDTO, aTarget As efm.RndvCy) As efm.RndvCy
            If aTarget Is Nothing Then aTarget = New efm.RndvCy()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.VALID_SQC_RULE1 = aSource.ValidSqcRule1
            aTarget.VALID_SQC_RULE2 = aSource.ValidSqcRule2
            aTarget.VALID_SQC_RULE3 = aSource.ValidSqcRule3
            aTarget.VALID_SQC_RULE4 = aSource.ValidSqcRule4
            aTarget.VALID_SQC_RULE5 = aSource.ValidSqcRule5
            aTarget.VALID_SQC_RULE6 = aSource.ValidSqcRule6
            aTarget.VALID_SQC_RULE7 = aSource.ValidSqcRule7
            aTarget.CY = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.IS_TEMPLATE = aSource.IsTemplate
            aTarget.CHART_TITLE = aSource.ChartTitle
            aTarget.X_AXIS_TITLE = aSource.XAxisTitle
            aTarget.Y_AXIS_TITLE = aSource.YAxisTitle
            aTarget.Y_AXIS_UNIT = aSource.YAxisUnit
            aTarget.X_LABEL = aSource.XLabel
            aTarget.SORT_BY_X = aSource.SortByX
            aTarget.DATAPOINT_CNT = aSource.DatapointCount
            aTarget.DATAPOINT_UNIT = aSource.DatapointUnit
            aTarget.XR_MEASUREMENTS = aSource.XrMeasurements
            aTarget.XR_MAX_CHARTS = aSource.XrMaxCharts
            aTarget.ASSIGN_CF = aSource.AssignmentCustomFunction
            aTarget.VALID_CF = aSource.ValidationCustomFunction
            aTarget.VISUAL_CF = aSource.VisualizationCustomFunction
            aTarget.CH_LC = aSource.ChartLifeCycleID
            aTarget.CH_LC_VERSION = aSource.ChartLifeCycleVersion
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.CY_CLASS = aSource.ChartTypeClass
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.AR = aSource.AccessRight
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.CompetenceFullDTO, aTarget As efm.RndvCm) As efm.RndvCm
            If aTarget Is Nothing Then aTarget = New efm.RndvCm()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.CM = aSource.ID.GetValueOrDefault()
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Belmebex.Model.ComponentFullDTO, aTarget As bli.FWB.Model.FormulationComponentDTO) As bli.FWB.Model.FormulationComponentDTO
            If aTarget Is Nothing Then aTarget = New bli.FWB.Model.FormulationComponentDTO()
            aTarget.Quantity = aSource.Quantity
            aTarget.StringQuantity = aSource.StringQuantity
            aTarget.AllowModify = aSource.AllowModify
            aTarget.ID = aSource.ID
            aTarget.ObjectVersion = aSource.ObjectVersion
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Description = aSource.Description
            aTarget.Identifier = aSource.Identifier
            aTarget.ParentIdentifier = aSource.ParentIdentifier
            aTarget.Sequence = aSource.Sequence
            aTarget.Format = aSource.Format
            aTarget.Declared = aSource.Declared
            aTarget.LogHistory = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Belmebex.Model.ComponentFunctionDTO, aTarget As efm.RndvFn) As efm.RndvFn
            If aTarget Is Nothing Then aTarget = New efm.RndvFn()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.FN = aSource.ID.GetValueOrDefault()
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LOG_HS = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Belmebex.Model.ComponentGroupDTO, aTarget As efm.RndvGr) As efm.RndvGr
            If aTarget Is Nothing Then aTarget = New efm.RndvGr()
            aTarget.GR = aSource.ID.GetValueOrDefault()
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ConditionSetConditionDTO, aTarget As efm.RndvCsCn) As efm.RndvCsCn
            If aTarget Is Nothing Then aTarget = New efm.RndvCsCn()
            aTarget.VALUE = aSource.Value
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ConditionSetFullDTO, aTarget As efm.RndvCs) As efm.RndvCs
            If aTarget Is Nothing Then aTarget = New efm.RndvCs()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.CS = aSource.ID.GetValueOrDefault()
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ContactFullDTO, aTarget As efm.RndvContact) As efm.RndvContact
            If aTarget Is Nothing Then aTarget = New efm.RndvContact()
            aTarget.CONTACT = aSource.ID
            aTarget.FIRST_NAME = aSource.FirstName
            aTarget.MIDDLE_NAME = aSource.MiddleName
            aTarget.LAST_NAME = aSource.LastName
            aTarget.PRIMARY_EMAIL = aSource.PrimaryEmail
            aTarget.TITLE = aSource.Title
            aTarget.FUNCTION_NAME = aSource.FunctionName
            aTarget.COMPANY = aSource.Company
            aTarget.PHONE_NUMBER = aSource.PhoneNumber
            aTarget.APPLICATION_USER = aSource.ApplicationUser
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ContactImageDTO, aTarget As efm.RndvContactDc) As efm.RndvContactDc
            If aTarget Is Nothing Then aTarget = New efm.RndvContactDc()
            aTarget.DC = aSource.ID
            aTarget.DESCRIPTION = aSource.Description
            aTarget.CREATION_DATE = aSource.CreationDate
            aTarget.CREATED_BY = aSource.CreatedBy
            aTarget.TOOLTIP = aSource.ToolTip
            aTarget.DATA = aSource.Data
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.DocumentDTO, aTarget As efm.RndvDc) As efm.RndvDc
            If aTarget Is Nothing Then aTarget = New efm.RndvDc()
            aTarget.DESCRIPTION = aSource.Description
            aTarget.DC = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.CREATION_DATE = aSource.CreationDate
            aTarget.CREATED_BY = aSource.CreatedBy
            aTarget.LAST_MODIFIED = aSource.LastModified
            aTarget.TOOLTIP = aSource.ToolTip
            aTarget.URL = aSource.Url
            aTarget.DATA = aSource.Data
            aTarget.LAST_CHECKOUT_BY = aSource.LastCheckoutBy
            aTarget.LAST_CHECKOUT_URL = aSource.LastCheckoutUrl
            aTarget.CHECKED_OUT = aSource.CheckedOut
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.DC_CLASS = aSource.DocumentClass
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.DC_TP = aSource.DocumentTypeId.GetValueOrDefault()
            aTarget.DATA_HASH = aSource.DataHash
            aTarget.NAME = aSource.Name
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.EquipmentConstantDTO, aTarget As efm.RndvEqCt) As efm.RndvEqCt
            If aTarget Is Nothing Then aTarget = New efm.RndvEqCt()
            aTarget.VALUE_S = aSource.ValueS
            aTarget.EQ = aSource.EquipmentId.GetValueOrDefault()
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.MANUALLY_ENTERED = aSource.ManuallyEntered
            aTarget.VALUE_F = aSource.ValueF
            aTarget.FORMAT = aSource.Format
            aTarget.UNIT = aSource.Unit
            aTarget.SC = aSource.Sample
            aTarget.PG = aSource.ParameterGroup
            aTarget.PGNODE = aSource.ParameterGroupNode
            aTarget.PA = aSource.Parameter
            aTarget.PANODE = aSource.ParameterNode
            aTarget.ME = aSource.Method
            aTarget.MENODE = aSource.MethodNode
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.EquipmentHeaderDTO, aTarget As efm.RndvEq) As efm.RndvEq
            If aTarget Is Nothing Then aTarget = New efm.RndvEq()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.EQ = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.SERIAL_NO = aSource.SerialNumber
            aTarget.SUPPLIER = aSource.Supplier
            aTarget.LO = aSource.Location
            aTarget.INVEST_COST = aSource.InvestmentCost
            aTarget.USAGE_COST = aSource.UsageCost
            aTarget.IN_SERVICE_DATE = aSource.InServiceDate
            aTarget.USAGE = aSource.Usage
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.WARN_LEVEL = aSource.WarningLevel
            aTarget.SS = aSource.Status
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.AR = aSource.AccessRight
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.CATEGORY = aSource.Category
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.EquipmentTypeFullDTO, aTarget As efm.RndvEqTp) As efm.RndvEqTp
            If aTarget Is Nothing Then aTarget = New efm.RndvEqTp()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.EventTemplateFullDTO, aTarget As efm.RndvEt) As efm.RndvEt
            If aTarget Is Nothing Then aTarget = New efm.RndvEt()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.ET = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.COLOR = aSource.Color
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AR = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FWB.Model.FormulationBomHeaderDTO, aTarget As efm.RndvFmBomHeader) As efm.RndvFmBomHeader
            If aTarget Is Nothing Then aTarget = New efm.RndvFmBomHeader()
            aTarget.RQ = aSource.Request
            aTarget.LO = aSource.Location
            aTarget.ALTERNATIVE = aSource.Alternative
            aTarget.BOM_USAGE = aSource.BomUsage
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FWB.Model.FormulationComponentDTO, aTarget As bli.Belmebex.Model.ComponentFullDTO) As bli.Belmebex.Model.ComponentFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.ComponentFullDTO()
            aTarget.ID = aSource.ID
            aTarget.ObjectVersion = aSource.ObjectVersion
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Quantity = aSource.Quantity
            aTarget.StringQuantity = aSource.StringQuantity
            aTarget.Format = aSource.Format
            aTarget.Description = aSource.Description
            aTarget.Identifier = aSource.Identifier
            aTarget.ParentIdentifier = aSource.ParentIdentifier
            aTarget.Sequence = aSource.Sequence
            aTarget.Declared = aSource.Declared
            aTarget.AllowModify = aSource.AllowModify
            aTarget.LogHistory = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FWB.Model.FormulationComponentDTO, aTarget As bli.FWB.Model.FormulationRolledupComponentDTO) As bli.FWB.Model.FormulationRolledupComponentDTO
            If aTarget Is Nothing Then aTarget = New bli.FWB.Model.FormulationRolledupComponentDTO()
            aTarget.AllowModify = aSource.AllowModify
            aTarget.ID = aSource.ID
            aTarget.ObjectVersion = aSource.ObjectVersion
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Description = aSource.Description
            aTarget.Identifier = aSource.Identifier
            aTarget.ParentIdentifier = aSource.ParentIdentifier
            aTarget.Sequence = aSource.Sequence
            aTarget.Format = aSource.Format
            aTarget.Declared = aSource.Declared
            aTarget.LogHistory = aSource.LogHistory
            aTarget.InfoCard = aSource.InfoCard
            aTarget.InfoCardNode = aSource.InfoCardNode
            aTarget.InfoFieldNode = aSource.InfoFieldNode
            aTarget.AddedByUser = aSource.AddedByUser
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FormulationFavoriteDTO, aTarget As efm.RndvFmFavorite) As efm.RndvFmFavorite
            If aTarget Is Nothing Then aTarget = New efm.RndvFmFavorite()
            aTarget.MAT = aSource.MaterialID
            aTarget.ITEM = aSource.ItemID
            aTarget.TYPE = aSource.Type
            aTarget.TITLE = aSource.Title
            aTarget.FIELD_TITLE = aSource.FieldTitle
            aTarget.KEY = aSource.Key
            aTarget.AS_GAUGER = aSource.AsGauger
            aTarget.MIN = aSource.Min
            aTarget.MAX = aSource.Max
            aTarget.LOG_HS = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FormulationFavoriteDTO, aTarget As efm.RndvFtFavorite) As efm.RndvFtFavorite
            If aTarget Is Nothing Then aTarget = New efm.RndvFtFavorite()
            aTarget.MAT = aSource.MaterialID
            aTarget.ITEM = aSource.ItemID
            aTarget.TYPE = aSource.Type
            aTarget.TITLE = aSource.Title
            aTarget.FIELD_TITLE = aSource.FieldTitle
            aTarget.KEY = aSource.Key
            aTarget.AS_GAUGER = aSource.AsGauger
            aTarget.MIN = aSource.Min
            aTarget.MAX = aSource.Max
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FWB.Model.FormulationLayoutDTO, aTarget As efm.RndvFmLy) As efm.RndvFmLy
            If aTarget Is Nothing Then aTarget = New efm.RndvFmLy()
            aTarget.RQ = aSource.Request
            aTarget.LY = aSource.Layout
            aTarget.LY_VERSION = aSource.LayoutVersion
            aTarget.LY_TP = aSource.LayoutType
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FWB.Model.FormulationLayoutDetailDTO, aTarget As efm.RndvFmLyDetails) As efm.RndvFmLyDetails
            If aTarget Is Nothing Then aTarget = New efm.RndvFmLyDetails()
            aTarget.DISP_TITLE = aSource.DisplayTitle
            aTarget.RQ = aSource.Request
            aTarget.LY = aSource.Layout
            aTarget.LY_VERSION = aSource.LayoutVersion
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.COL_ID = aSource.ColumnID
            aTarget.COL_TP = aSource.ColumnType
            aTarget.COL_LEN = aSource.ColumnLength
            aTarget.DISP_STYLE = aSource.DisplayStyle
            aTarget.DISP_WIDTH = aSource.DisplayWidth.GetValueOrDefault()
            aTarget.DISP_FORMAT = aSource.DisplayFormat
            aTarget.COL_ORDER = aSource.ColumnOrder
            aTarget.COL_ASC = aSource.ColumnAscending
            aTarget.COL_ALIGNMENT_HEADER = aSource.ColumnAlignmentHeader
            aTarget.COL_ALIGNMENT = aSource.ColumnAlignment
            aTarget.COL_HIDDEN = aSource.ColumnHidden
            aTarget.COL_PROTECTED = aSource.ColumnProtected
            aTarget.COL_FROZEN = aSource.ColumnFrozen
            aTarget.COL_RESIZABLE = aSource.ColumnResizable
            aTarget.COL_FILTER = aSource.ColumnFilterable
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.DEFAULT_FORMULA = aSource.DefaultFormula
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FWB.Model.FormulationMaterialDTO, aTarget As efm.RndvFmMat) As efm.RndvFmMat
            If aTarget Is Nothing Then aTarget = New efm.RndvFmMat()
            aTarget.RQ = aSource.Request
            aTarget.ORDER = aSource.Order
            aTarget.LEVEL = aSource.Level
            aTarget.MATERIAL_VALUE = aSource.MaterialValue
            aTarget.DESCRIPTION = aSource.Description
            aTarget.QUANTITY = aSource.Quantity
            aTarget.RESCALED_QTY = aSource.RescaledQuantity
            aTarget.RELATIVE_QTY = aSource.RelativeQuantity
            aTarget.ROLLEDUP_QTY = aSource.RolledupQuantity
            aTarget.UNIT = aSource.Unit
            aTarget.IS_MAKEUP = aSource.IsMakeUp
            aTarget.IS_PINNED = aSource.IsPinned
            aTarget.ITEM_CHANGED = aSource.ItemChanged
            aTarget.LOG_HS = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FWB.Model.FormulationPriceDTO, aTarget As bli.FWB.Model.FormulationPriceIdentifier) As bli.FWB.Model.FormulationPriceIdentifier
            If aTarget Is Nothing Then aTarget = New bli.FWB.Model.FormulationPriceIdentifier()
            aTarget.PriceType = aSource.PriceType
            aTarget.PlantLO = aSource.PlantLO
            aTarget.IsDynamic = aSource.IsDynamic
            aTarget.DynamicPlant = aSource.DynamicPlant
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FWB.Model.FormulationPriceDTO, aTarget As efm.RndvFmMatPrice) As efm.RndvFmMatPrice
            If aTarget Is Nothing Then aTarget = New efm.RndvFmMatPrice()
            aTarget.MAT_UNIQUE_ID = aSource.MaterialUniqueID
            aTarget.PRICE = aSource.Price
            aTarget.CONTRIBUTED_PRICE = aSource.ContributedPrice
            aTarget.ROLLEDUP_PRICE = aSource.RolledupPrice
            aTarget.LOG_HS = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.FWB.Model.FormulationRolledupComponentDTO, aTarget As bli.Belmebex.Model.ComponentFullDTO) As bli.Belmebex.Model.ComponentFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.ComponentFullDTO()
            aTarget.ID = aSource.ID
            aTarget.ObjectVersion = aSource.ObjectVersion
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Format = aSource.Format
            aTarget.Description = aSource.Description
            aTarget.Identifier = aSource.Identifier
            aTarget.ParentIdentifier = aSource.ParentIdentifier
            aTarget.Sequence = aSource.Sequence
            aTarget.Declared = aSource.Declared
            aTarget.AllowModify = aSource.AllowModify
            aTarget.LogHistory = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As Global.RnD.Common.History.IExtendedAuditEntity, aTarget As bli.Model.HistoryDetailsDTO) As bli.Model.HistoryDetailsDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.HistoryDetailsDTO()
            aTarget.TrSeq = aSource.TR_SEQ
            aTarget.EvSeq = aSource.EV_SEQ
            aTarget.OldValue = aSource.OLD_VALUE
            aTarget.NewValue = aSource.NEW_VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As Global.RnD.Common.History.IStandardAuditEntity, aTarget As bli.Model.HistoryDTO) As bli.Model.HistoryDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.HistoryDTO()
            aTarget.Who = aSource.WHO
            aTarget.WhoDescription = aSource.WHO_DESCRIPTION
            aTarget.What = aSource.WHAT
            aTarget.WhatDescription = aSource.WHAT_DESCRIPTION
            aTarget.LogDate = aSource.LOGDATE
            aTarget.Why = aSource.WHY
            aTarget.TrSeq = aSource.TR_SEQ
            aTarget.EvSeq = aSource.EV_SEQ
            aTarget.LanguageId = aSource.LANG_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.InfoFieldFullDTO, aTarget As bli.Model.InfoFieldFullDTO) As bli.Model.InfoFieldFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldFullDTO()
            aTarget.ParentId = aSource.ParentId
            aTarget.ParentVersion = aSource.ParentVersion
            aTarget.InfoCard = aSource.InfoCard
            aTarget.InfoCardVersion = aSource.InfoCardVersion
            aTarget.InfoCardNodeNumber = aSource.InfoCardNodeNumber
            aTarget.ID = aSource.ID
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.InfoFieldNodeNumber = aSource.InfoFieldNodeNumber
            aTarget.TabIndexNumber = aSource.TabIndexNumber
            aTarget.ObjectVersion = aSource.ObjectVersion
            aTarget.Align = aSource.Align
            aTarget.InfoFieldValue = aSource.InfoFieldValue
            aTarget.InfoFieldValueF = aSource.InfoFieldValueF
            aTarget.Format = aSource.Format
            aTarget.PositionX = aSource.PositionX
            aTarget.PositionY = aSource.PositionY
            aTarget.IsProtected = aSource.IsProtected
            aTarget.IsMandatory = aSource.IsMandatory
            aTarget.IsHidden = aSource.IsHidden
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.DisplayLength = aSource.DisplayLength
            aTarget.DisplayType = aSource.DisplayType
            aTarget.DisplayRows = aSource.DisplayRows
            aTarget.InfoFieldClass = aSource.InfoFieldClass
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.LifecycleVersion = aSource.LifecycleVersion
            aTarget.LifeCycleDescription = aSource.LifeCycleDescription
            aTarget.SampleLifeCycleID = aSource.SampleLifeCycleID
            aTarget.LookUpPtr = aSource.LookUpPtr
            aTarget.StatusStyle1 = aSource.StatusStyle1
            aTarget.SqlValue = aSource.SqlValue
            aTarget.ReferencedObject = aSource.ReferencedObject
            aTarget.ReferencedObjectType = aSource.ReferencedObjectType
            aTarget.EffectiveFrom = aSource.EffectiveFrom
            aTarget.EffectiveTill = aSource.EffectiveTill
            aTarget.DefaultValueType = aSource.DefaultValueType
            aTarget.ValidationCF = aSource.ValidationCF
            aTarget.PostAction = aSource.PostAction
            aTarget.InheritAttribute = aSource.InheritAttribute
            aTarget.Comment = aSource.Comment
            aTarget.CommentRequired = aSource.CommentRequired
            aTarget.LastComment = aSource.LastComment
            aTarget.IsNewEntity = aSource.IsNewEntity
            aTarget.ValidationIsOverruled = aSource.ValidationIsOverruled
            aTarget.CalculationFormula = aSource.CalculationFormula
            aTarget.Identifier = aSource.Identifier
            aTarget.AllowModify = aSource.AllowModify
            aTarget.Active = aSource.Active
            aTarget.Status = aSource.Status
            aTarget.StatusDescription = aSource.StatusDescription
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.RadioButtonGroup = aSource.RadioButtonGroup
            aTarget.LayoutId = aSource.LayoutId
            aTarget.AccessRight = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.InfoFieldFullDTO, aTarget As efm.RndvIe) As efm.RndvIe
            If aTarget Is Nothing Then aTarget = New efm.RndvIe()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.FORMAT = aSource.Format
            aTarget.VALID_CF = aSource.ValidationCF
            aTarget.ALIGN = aSource.Align
            aTarget.SC_LC = aSource.SampleLifeCycleID
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.IE_CLASS = aSource.InfoFieldClass
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.RADIO_BUTTON_GROUP = aSource.RadioButtonGroup
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.MANDATORY = aSource.IsMandatory
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.DEF_VAL_TP = aSource.DefaultValueType
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.COMMENT_REQUIRED = aSource.CommentRequired
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.InfoProfileFullDTO, aTarget As efm.RndvIp) As efm.RndvIp
            If aTarget Is Nothing Then aTarget = New efm.RndvIp()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.IP = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.WINSIZE_X = aSource.WinSizeX
            aTarget.WINSIZE_Y = aSource.WinSizeY
            aTarget.IS_TEMPLATE = aSource.IsTemplate
            aTarget.SC_LC = aSource.SampleLifeCycleID
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.IP_CLASS = aSource.InfoProfileClass
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.InfoProfileHeaderDTO, aTarget As bli.InfoProfileFullDTO) As bli.InfoProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.InfoProfileFullDTO()
            aTarget.ID = aSource.ID
            aTarget.ObjectVersion = aSource.ObjectVersion
            aTarget.EffectiveFrom = aSource.EffectiveFrom
            aTarget.EffectiveTill = aSource.EffectiveTill
            aTarget.Description = aSource.Description
            aTarget.WinSizeX = aSource.WinSizeX
            aTarget.WinSizeY = aSource.WinSizeY
            aTarget.IsProtected = aSource.IsProtected
            aTarget.IsHidden = aSource.IsHidden
            aTarget.IsTemplate = aSource.IsTemplate
            aTarget.InfoProfileClass = aSource.InfoProfileClass
            aTarget.LogHistory = aSource.LogHistory
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.LifecycleVersion = aSource.LifecycleVersion
            aTarget.LifeCycleDescription = aSource.LifeCycleDescription
            aTarget.StatusStyle1 = aSource.StatusStyle1
            aTarget.Sequence = aSource.Sequence
            aTarget.IsCurrent = aSource.IsCurrent
            aTarget.SampleLifeCycleID = aSource.SampleLifeCycleID
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.InheritAttribute = aSource.InheritAttribute
            aTarget.IsCreatedAfterFixRendering = aSource.IsCreatedAfterFixRendering
            aTarget.ImageLink = aSource.ImageLink
            aTarget.LastComment = aSource.LastComment
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.StepStatus = aSource.StepStatus
            aTarget.StatusDescription = aSource.StatusDescription
            aTarget.Status = aSource.Status
            aTarget.Active = aSource.Active
            aTarget.AllowModify = aSource.AllowModify
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.InfoProfileInfoFieldDefinitionFullDTO, aTarget As efm.RndvIpIe) As efm.RndvIpIe
            If aTarget Is Nothing Then aTarget = New efm.RndvIpIe()
            aTarget.IEVALUE = aSource.IE_Value
            aTarget.IP = aSource.IP.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.IE = aSource.IE.GetValueOrDefault()
            aTarget.IE_VERSION = aSource.IE_Version
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.POS_X = aSource.PositionX
            aTarget.POS_Y = aSource.PositionY
            aTarget.CALC_FORMULA = aSource.CalculationFormula
            aTarget.IDENTIFIER = aSource.Identifier
            aTarget.RADIO_BUTTON_GROUP = aSource.RadioButtonGroup
            aTarget.POSITION = aSource.Position
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.MANDATORY = aSource.IsMandatory
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.DEF_VAL_TP = aSource.DefaultValueType
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.InterventionDTO, aTarget As efm.RndvEqInt) As efm.RndvEqInt
            If aTarget Is Nothing Then aTarget = New efm.RndvEqInt()
            aTarget.DESCRIPTION = aSource.Description
            aTarget.EQ = aSource.EquipmentId.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.INTERVENTION = aSource.InterventionId
            aTarget.SEQ = aSource.Sequence
            aTarget.ST = aSource.SampleType
            aTarget.ST_VERSION = aSource.SampleTypeVersion
            aTarget.MT = aSource.MethodDefinition
            aTarget.MT_VERSION = aSource.MethodDefinitionVersion
            aTarget.CAL_VAL = aSource.CalValue
            aTarget.CAL_COST = aSource.CalCost
            aTarget.CAL_TIME_VAL = aSource.CalTimeValue
            aTarget.CAL_TIME_UNIT = aSource.CalTimeUnit
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.GRACE_VAL = aSource.GraceValue
            aTarget.GRACE_UNIT = aSource.GraceUnit
            aTarget.SC = aSource.Sample
            aTarget.PG = aSource.ParameterGroup
            aTarget.PGNODE = aSource.ParameterGroupNode
            aTarget.PA = aSource.Parameter
            aTarget.PANODE = aSource.ParameterNode
            aTarget.ME = aSource.Method
            aTarget.MENODE = aSource.MethodNode
            aTarget.WARN_LEVEL = aSource.WarningLevel
            aTarget.WARN_UPFRONT = aSource.WarningUpfront
            aTarget.UPFRONT_VAL = aSource.UpfrontValue
            aTarget.UPFRONT_UNIT = aSource.UpfrontUnit
            aTarget.WARN_GRACE = aSource.WarningGrace
            aTarget.SEVERITY = aSource.Severity
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LayoutDetailDTO, aTarget As bli.FWB.Model.FormulationLayoutDetailDTO) As bli.FWB.Model.FormulationLayoutDetailDTO
            If aTarget Is Nothing Then aTarget = New bli.FWB.Model.FormulationLayoutDetailDTO()
            aTarget.Layout = aSource.Layout
            aTarget.LayoutVersion = aSource.LayoutVersion
            aTarget.Sequence = aSource.Sequence
            aTarget.LayoutType = aSource.LayoutType
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Aggregate = aSource.Aggregate
            aTarget.ColumnID = aSource.ColumnID
            aTarget.ColumnType = aSource.ColumnType
            aTarget.ColumnIDDescription = aSource.ColumnIDDescription
            aTarget.ColumnTypeDescription = aSource.ColumnTypeDescription
            aTarget.ColumnLength = aSource.ColumnLength
            aTarget.ColumnOrder = aSource.ColumnOrder
            aTarget.ColumnAscending = aSource.ColumnAscending
            aTarget.ColumnAlignmentHeader = aSource.ColumnAlignmentHeader
            aTarget.ColumnAlignment = aSource.ColumnAlignment
            aTarget.ColumnHidden = aSource.ColumnHidden
            aTarget.ColumnProtected = aSource.ColumnProtected
            aTarget.ColumnFrozen = aSource.ColumnFrozen
            aTarget.ColumnResizable = aSource.ColumnResizable
            aTarget.ColumnFilterable = aSource.ColumnFilterable
            aTarget.DisplayFormat = aSource.DisplayFormat
            aTarget.DisplayStyle = aSource.DisplayStyle
            aTarget.DisplayTitle = aSource.DisplayTitle
            aTarget.DisplayType = aSource.DisplayType
            aTarget.DisplayWidth = aSource.DisplayWidth
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LayoutDetailDTO, aTarget As efm.RndvLyDetails) As efm.RndvLyDetails
            If aTarget Is Nothing Then aTarget = New efm.RndvLyDetails()
            aTarget.DISP_TITLE = aSource.DisplayTitle
            aTarget.LY = aSource.Layout
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.COL_ID = aSource.ColumnID
            aTarget.COL_TP = aSource.ColumnType
            aTarget.COL_LEN = aSource.ColumnLength
            aTarget.DISP_STYLE = aSource.DisplayStyle
            aTarget.DISP_WIDTH = aSource.DisplayWidth.GetValueOrDefault()
            aTarget.DISP_FORMAT = aSource.DisplayFormat
            aTarget.COL_ORDER = aSource.ColumnOrder
            aTarget.COL_ASC = aSource.ColumnAscending
            aTarget.COL_ALIGNMENT_HEADER = aSource.ColumnAlignmentHeader
            aTarget.COL_ALIGNMENT = aSource.ColumnAlignment
            aTarget.COL_HIDDEN = aSource.ColumnHidden
            aTarget.COL_PROTECTED = aSource.ColumnProtected
            aTarget.COL_FROZEN = aSource.ColumnFrozen
            aTarget.COL_RESIZABLE = aSource.ColumnResizable
            aTarget.COL_FILTER = aSource.ColumnFilterable
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LayoutFullDTO, aTarget As efm.RndvLy) As efm.RndvLy
            If aTarget Is Nothing Then aTarget = New efm.RndvLy()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.LY_TP = aSource.LayoutType
            aTarget.LY = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LayoutPreferenceDTO, aTarget As efm.RndvLyPref) As efm.RndvLyPref
            If aTarget Is Nothing Then aTarget = New efm.RndvLyPref()
            aTarget.LY = aSource.Layout
            aTarget.SEQ = aSource.Sequence
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LifeCycleFullDTO, aTarget As efm.RndvLc) As efm.RndvLc
            If aTarget Is Nothing Then aTarget = New efm.RndvLc()
            aTarget.NAME = aSource.Name
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.ID = aSource.ID
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.IS_TEMPLATE = aSource.IsTemplate
            aTarget.SS_AFTER_REANALYSIS = aSource.StatusAfterReanalysis
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.LC_DESC = aSource.LifeCycleDescription
            aTarget.SS = aSource.Status
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LifeCycleStatusDTO, aTarget As efm.RndvLcSs) As efm.RndvLcSs
            If aTarget Is Nothing Then aTarget = New efm.RndvLcSs()
            aTarget.LC = aSource.LifeCycleId
            aTarget.SS = aSource.ID.GetValueOrDefault()
            aTarget.MAX_DELAY_UNIT = aSource.MaximumDelayUnit
            aTarget.POS_X = aSource.PositionX
            aTarget.POS_Y = aSource.PositionY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LocationFullDTO, aTarget As efm.RndvLo) As efm.RndvLo
            If aTarget Is Nothing Then aTarget = New efm.RndvLo()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.LO = aSource.ID
            aTarget.LO_TYPE = aSource.LocationType.GetValueOrDefault()
            aTarget.TIMEZONE = aSource.TimeZone
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LocationTypeDTO, aTarget As efm.RndvLoType) As efm.RndvLoType
            If aTarget Is Nothing Then aTarget = New efm.RndvLoType()
            aTarget.DESCRIPTION = aSource.Description
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.GUID = aSource.GUID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.MeasurementRangesDTO, aTarget As efm.RndvEqMr) As efm.RndvEqMr
            If aTarget Is Nothing Then aTarget = New efm.RndvEqMr()
            aTarget.L_DETECTION_LIMIT = aSource.LDtct
            aTarget.L_DETERM_LIMIT = aSource.LDtrm
            aTarget.H_DETERM_LIMIT = aSource.HDtrm
            aTarget.H_DETECTION_LIMIT = aSource.HDtct
            aTarget.UNIT = aSource.Unit
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.MeasurementRangesDTO, aTarget As efm.RndvMtMr) As efm.RndvMtMr
            If aTarget Is Nothing Then aTarget = New efm.RndvMtMr()
            aTarget.L_DETECTION_LIMIT = aSource.LDtct
            aTarget.L_DETERM_LIMIT = aSource.LDtrm
            aTarget.H_DETERM_LIMIT = aSource.HDtrm
            aTarget.H_DETECTION_LIMIT = aSource.HDtct
            aTarget.UNIT = aSource.Unit
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.MethodDefinitionFullDTO, aTarget As bli.Model.MixedMethodDTO) As bli.Model.MixedMethodDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MixedMethodDTO()
            aTarget.Sequence = aSource.Sequence.GetValueOrDefault()
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.Description = aSource.Description
            aTarget.StatusStyle1 = aSource.StatusStyle1
            aTarget.AllowModify = aSource.AllowModify
            aTarget.AccessRight = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.MethodDefinitionFullDTO, aTarget As efm.RndvMt) As efm.RndvMt
            If aTarget Is Nothing Then aTarget = New efm.RndvMt()
            aTarget.AccessRight = aSource.AccessRight
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.UNIT = aSource.Unit
            aTarget.IS_TEMPLATE = aSource.IsTemplate
            aTarget.EXECUTOR = aSource.Executor
            aTarget.FORMAT = aSource.Format
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.CONFIRM_COMPLETE = aSource.ConfirmComplete
            aTarget.AUTO_CREATE_CELLS = aSource.AutoCreateCells
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.MethodDefinitionMethodCellDTO, aTarget As efm.RndvMtCell) As efm.RndvMtCell
            If aTarget Is Nothing Then aTarget = New efm.RndvMtCell()
            aTarget.VALUE_S = aSource.ValueS
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.VALUE_F = aSource.ValueF
            aTarget.POS_X = aSource.PositionX
            aTarget.POS_Y = aSource.PositionY
            aTarget.ALIGN = aSource.Align
            aTarget.WINSIZE_X = aSource.WinSizeX
            aTarget.WINSIZE_Y = aSource.WinSizeY
            aTarget.INPUT_SOURCE = aSource.InputSource
            aTarget.INPUT_PP = aSource.InputPP
            aTarget.INPUT_PP_VERSION = aSource.InputPPVersion
            aTarget.INPUT_PR = aSource.InputPR
            aTarget.INPUT_PR_VERSION = aSource.InputPRVersion
            aTarget.INPUT_MT = aSource.InputMT
            aTarget.INPUT_MT_VERSION = aSource.InputMTVersion
            aTarget.SAVE_PP = aSource.SavePP
            aTarget.SAVE_PP_VERSION = aSource.SavePPVersion
            aTarget.SAVE_PR = aSource.SavePR
            aTarget.SAVE_PR_VERSION = aSource.SavePRVersion
            aTarget.SAVE_MT = aSource.SaveMT
            aTarget.SAVE_MT_VERSION = aSource.SaveMTVersion
            aTarget.SAVE_RESULT_COLUMN = aSource.SaveResultColumn
            aTarget.SAVE_UNIT_COLUMN = aSource.SaveUnitColumn
            aTarget.SAVE_COLUMN_HASHEADER = aSource.SaveColumnHasHeader
            aTarget.DILUTION = aSource.Dilution
            aTarget.UNIT = aSource.Unit
            aTarget.FORMAT = aSource.Format
            aTarget.CALC_TP = aSource.CalculationType
            aTarget.CALC_FORMULA = aSource.CalculationFormula
            aTarget.MAX_X = aSource.MaxX
            aTarget.MAX_Y = aSource.MaxY
            aTarget.MULTI_SELECT = aSource.MultiSelected
            aTarget.CREATE_NEW = aSource.CreateNew
            aTarget.CELL_TP = aSource.CellType
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.MANDATORY = aSource.IsMandatory
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.INPUT_TP = aSource.InputType
            aTarget.SAVE_TP = aSource.SaveType
            aTarget.SAVE_ID = aSource.SaveID
            aTarget.COL_GROUP = aSource.ColumnGroup
            aTarget.RADIO_BUTTON_GROUP = aSource.RadioButtonGroup
            aTarget.LY = aSource.LayoutId
            aTarget.COMMENT_REQUIRED = aSource.CommentRequired
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ParameterDefinitionChartTypeDTO, aTarget As efm.RndvPrCy) As efm.RndvPrCy
            If aTarget Is Nothing Then aTarget = New efm.RndvPrCy()
            aTarget.PR = aSource.ParameterDefinition
            aTarget.VERSION = aSource.Version
            aTarget.CY = aSource.ChartTypeId
            aTarget.CY_VERSION = aSource.ChartTypeVersion
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ParameterDefinitionFullDTO, aTarget As efm.RndvPr) As efm.RndvPr
            If aTarget Is Nothing Then aTarget = New efm.RndvPr()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.DEF_VAL = aSource.DefaultValue
            aTarget.PR = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.PR_VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.UNIT = aSource.Unit
            aTarget.FORMAT = aSource.Format
            aTarget.DELAY = aSource.Delay.GetValueOrDefault()
            aTarget.CALC_CF = aSource.CalculationCustomFunction
            aTarget.ALARM_ORDER = aSource.AlarmOrder
            aTarget.SETA_SPECS = aSource.SetASpecs
            aTarget.SETA_TARGET = aSource.SetATarget
            aTarget.SETB_SPECS = aSource.SetBSpecs
            aTarget.SETB_TARGET = aSource.SetBTarget
            aTarget.SETC_SPECS = aSource.SetCSpecs
            aTarget.SETC_TARGET = aSource.SetCTarget
            aTarget.IS_TEMPLATE = aSource.IsTemplate
            aTarget.SC_LC = aSource.SampleLifeCycleID
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.DEF_VAL_TP = aSource.DefaultValueType
            aTarget.DELAY_UNIT = aSource.DelayUnit
            aTarget.CALC_METHOD = aSource.CalculationMethod
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.ParameterDefinitionMethodDefinitionFullDTO, aTarget As efm.RndvPrMt) As efm.RndvPrMt
            If aTarget Is Nothing Then aTarget = New efm.RndvPrMt()
            aTarget.PR = aSource.PR.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.MT = aSource.MT.GetValueOrDefault()
            aTarget.MT_VERSION = aSource.MT_Version
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.NR_MEASUR = aSource.NrMeasure
            aTarget.UNIT = aSource.Unit
            aTarget.FORMAT = aSource.Format
            aTarget.IGNORE_OTHER = aSource.IgnoreOther
            aTarget.ACCURACY = aSource.Accuracy
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.ALLOW_ADD = aSource.AllowAdd
            aTarget.POSITION = aSource.Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ParameterGroupHeaderDTO, aTarget As bli.Model.MixedParameterGroupDTO) As bli.Model.MixedParameterGroupDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MixedParameterGroupDTO()
            aTarget.ParameterGroup = aSource.ParameterGroup
            aTarget.ParameterGroupNode = aSource.ParameterGroupNode
            aTarget.ParameterProfileVersion = aSource.ParameterProfileVersion
            aTarget.Position = aSource.Position
            aTarget.ConfirmAssign = aSource.ConfirmAssign
            aTarget.StatusStyle1 = aSource.StatusStyle1
            aTarget.Description = aSource.Description
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            aTarget.ContextDescription = aSource.ContextDescription
            aTarget.ContextKey1Description = aSource.ContextKey1Description
            aTarget.ContextKey2Description = aSource.ContextKey2Description
            aTarget.ContextKey3Description = aSource.ContextKey3Description
            aTarget.ContextKey4Description = aSource.ContextKey4Description
            aTarget.ContextKey5Description = aSource.ContextKey5Description
            aTarget.ContextKey1Type = aSource.ContextKey1Type
            aTarget.ContextKey2Type = aSource.ContextKey2Type
            aTarget.ContextKey3Type = aSource.ContextKey3Type
            aTarget.ContextKey4Type = aSource.ContextKey4Type
            aTarget.ContextKey5Type = aSource.ContextKey5Type
            aTarget.AllowModify = aSource.AllowModify
            aTarget.AccessRight = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ParameterProfileFullDTO, aTarget As efm.RndvPp) As efm.RndvPp
            If aTarget Is Nothing Then aTarget = New efm.RndvPp()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.FORMAT = aSource.Format
            aTarget.DELAY = aSource.Delay.GetValueOrDefault()
            aTarget.IS_TEMPLATE = aSource.IsTemplate
            aTarget.SC_LC = aSource.SampleLifeCycleID
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.CONFIRM_ASSIGN = aSource.ConfirmAssignment
            aTarget.NEVER_CREATE_METHODS = aSource.NeverCreateMethods
            aTarget.DELAY_UNIT = aSource.DelayUnit
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ParameterProfileParameterDefinitionFullDTO, aTarget As efm.RndvPpPr) As efm.RndvPpPr
            If aTarget Is Nothing Then aTarget = New efm.RndvPpPr()
            aTarget.PP = aSource.PP.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            aTarget.PR = aSource.PR.GetValueOrDefault()
            aTarget.PR_VERSION = aSource.PR_Version
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.NR_MEASUR = aSource.NrMeasure
            aTarget.UNIT = aSource.Unit
            aTarget.FORMAT = aSource.Format
            aTarget.DELAY = aSource.Delay
            aTarget.IS_PP = aSource.IsPP
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.MT = aSource.MT
            aTarget.MT_VERSION = aSource.MT_Version
            aTarget.MT_NR_MEASUR = aSource.MT_Nr_Measure
            aTarget.DELAY_UNIT = aSource.DelayUnit
            aTarget.ALLOW_ADD = aSource.AllowAdd
            aTarget.POSITION = aSource.Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.PlateHeaderDTO, aTarget As efm.RndvPl) As efm.RndvPl
            If aTarget Is Nothing Then aTarget = New efm.RndvPl()
            aTarget.DESCRIPTION = aSource.Description
            aTarget.PL = aSource.ID.GetValueOrDefault()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.COMPLETE = aSource.Complete
            aTarget.PLATEHEADER_CF = aSource.PlateHeaderCF
            aTarget.CREATION_DATE = aSource.CreationDate
            aTarget.EXEC_START_DATE = aSource.ExecutionStartDate
            aTarget.EXEC_END_DATE = aSource.ExecutionEndDate
            aTarget.CREATED_BY = aSource.CreatedBy
            aTarget.PRIORITY = aSource.Priority
            aTarget.DUE_DATE = aSource.DueDate
            aTarget.RESPONSIBLE = aSource.Responsible
            aTarget.DATE1 = aSource.Date1
            aTarget.DATE2 = aSource.Date2
            aTarget.DATE3 = aSource.Date3
            aTarget.DATE4 = aSource.Date4
            aTarget.DATE5 = aSource.Date5
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            aTarget.AR = aSource.AccessRight
            aTarget.WELL_ASSIGNMENT_LY = aSource.WellAssignmentLayoutId
            aTarget.WELL_ASSIGNMENT_LY_VERSION = aSource.WellAssignmentLayoutVersion
            aTarget.WELL_DATA_ENTRY_LY = aSource.WellDataEntryLayoutId
            aTarget.WELL_DATA_ENTRY_LY_VERSION = aSource.WellDataEntryLayoutVersion
            aTarget.WELL_VALIDATION_LY = aSource.WellValidationLayoutId
            aTarget.WELL_VALIDATION_LY_VERSION = aSource.WellValidationLayoutVersion
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.PlateTypeFullDTO, aTarget As efm.RndvPlt) As efm.RndvPlt
            If aTarget Is Nothing Then aTarget = New efm.RndvPlt()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.PT = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.PLATEHEADER_CF = aSource.PlateHeaderCF
            aTarget.RESULTVALIDATION_CF = aSource.ResultValidationCF
            aTarget.FILLING_PATTERN_CF = aSource.FillingPatternCF
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.AR = aSource.AccessRight
            aTarget.WELL_ASSIGNMENT_LY = aSource.WellAssignmentLayout
            aTarget.WELL_ASSIGNMENT_LY_VERSION = aSource.WellAssignmentLayoutVersion
            aTarget.WELL_DATA_ENTRY_LY = aSource.WellDataEntryLayout
            aTarget.WELL_DATA_ENTRY_LY_VERSION = aSource.WellDataEntryLayoutVersion
            aTarget.WELL_VALIDATION_LY = aSource.WellValidationLayout
            aTarget.WELL_VALIDATION_LY_VERSION = aSource.WellValidationLayoutVersion
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.PlateTypeInfoProfileFullDTO, aTarget As efm.RndvPltIp) As efm.RndvPltIp
            If aTarget Is Nothing Then aTarget = New efm.RndvPltIp()
            aTarget.PT = aSource.PT.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.IP = aSource.IP.GetValueOrDefault()
            aTarget.IP_VERSION = aSource.IP_Version.GetValueOrDefault()
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.POSITION = aSource.Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.PlateTypeWellCellDTO, aTarget As efm.RndvPltMtCells) As efm.RndvPltMtCells
            If aTarget Is Nothing Then aTarget = New efm.RndvPltMtCells()
            aTarget.CELL = aSource.Cell
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.PlateTypeWellDTO, aTarget As efm.RndvPltWell) As efm.RndvPltWell
            If aTarget Is Nothing Then aTarget = New efm.RndvPltWell()
            aTarget.WELL_TP = aSource.WellType
            aTarget.IDENTIFICATION = aSource.Identification
            aTarget.MT = aSource.MethodDefinitionId
            aTarget.MT_VERSION = aSource.MethodDefinitionVersion
            aTarget.ST = aSource.SampleTypeId
            aTarget.ST_VERSION = aSource.SampleTypeVersion
            aTarget.FIXED_POSITION = aSource.FixedPosition
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ProtocolCellInfoProfileDTO, aTarget As efm.RndvPtCellIp) As efm.RndvPtCellIp
            If aTarget Is Nothing Then aTarget = New efm.RndvPtCellIp()
            aTarget.PT = aSource.Protocol.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.IP = aSource.InfoProfile.GetValueOrDefault()
            aTarget.IP_VERSION = aSource.InfoProfileVersion.GetValueOrDefault()
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ProtocolCellSampleTypeFullDTO, aTarget As efm.RndvPtCellSt) As efm.RndvPtCellSt
            If aTarget Is Nothing Then aTarget = New efm.RndvPtCellSt()
            aTarget.PT = aSource.Protocol.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.ST = aSource.SampleType.GetValueOrDefault()
            aTarget.ST_VERSION = aSource.SampleTypeVersion.GetValueOrDefault()
            aTarget.SC_LC = aSource.SampleLifeCycle
            aTarget.SC_LC_VERSION = aSource.SampleLifeCycleVersion
            aTarget.ADD_STPP = aSource.AddStPp
            aTarget.ADD_STIP = aSource.AddStIp
            aTarget.INHERIT_AU = aSource.InheritAttribute
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ProtocolConditionSetConditionDTO, aTarget As efm.RndvPtCsCn) As efm.RndvPtCsCn
            If aTarget Is Nothing Then aTarget = New efm.RndvPtCsCn()
            aTarget.PT = aSource.Protocol.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.VALUE = aSource.Value
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ProtocolConditionSetDTO, aTarget As efm.RndvPtCs) As efm.RndvPtCs
            If aTarget Is Nothing Then aTarget = New efm.RndvPtCs()
            aTarget.PT = aSource.Protocol.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.DESCRIPTION = aSource.Description
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ProtocolFullDTO, aTarget As efm.RndvPt) As efm.RndvPt
            If aTarget Is Nothing Then aTarget = New efm.RndvPt()
            aTarget.PT = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.DESCRIPTION = aSource.Description
            aTarget.DESCR_DOC = aSource.DescriptionDocument
            aTarget.DESCR_DOC_VERSION = aSource.DescriptionDocumentVersion
            aTarget.CONFIRM_USERID = aSource.ConfirmUserId
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.LABEL_FORMAT = aSource.LabelFormat
            aTarget.PLANNED_RESPONSIBLE = aSource.PlannedResponsible
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ProtocolTimePointDTO, aTarget As efm.RndvPtTp) As efm.RndvPtTp
            If aTarget Is Nothing Then aTarget = New efm.RndvPtTp()
            aTarget.PT = aSource.Protocol.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.ALLOW_UPFRONT = aSource.AllowUpfront
            aTarget.ALLOW_UPFRONT_UNIT = aSource.AllowUpfrontUnit
            aTarget.ALLOW_OVERDUE = aSource.AllowOverdue
            aTarget.ALLOW_OVERDUE_UNIT = aSource.AllowOverdueUnit
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Belmebex.Model.RegulationDTO, aTarget As efm.RndvReg) As efm.RndvReg
            If aTarget Is Nothing Then aTarget = New efm.RndvReg()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.REG = aSource.ID.GetValueOrDefault()
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.RequestClassDTO, aTarget As efm.RndvRtCl) As efm.RndvRtCl
            If aTarget Is Nothing Then aTarget = New efm.RndvRtCl()
            aTarget.DESCRIPTION = aSource.Description
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.RequestFullDTO, aTarget As efm.RndvRq) As efm.RndvRq
            If aTarget Is Nothing Then aTarget = New efm.RndvRq()
            aTarget.DESCRIPTION = aSource.Description
            aTarget.RQ = aSource.ID.GetValueOrDefault()
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.DESCR_DOC = aSource.DescriptionDocument
            aTarget.DESCR_DOC_VERSION = aSource.DescriptionDocumentVersion
            aTarget.SAMPLING_DATE = aSource.SamplingDate
            aTarget.CREATION_DATE = aSource.CreationDate
            aTarget.CREATED_BY = aSource.CreatedBy
            aTarget.EXEC_START_DATE = aSource.ExecutionStartDate
            aTarget.EXEC_END_DATE = aSource.ExecutionEndDate
            aTarget.DUE_DATE = aSource.DueDate
            aTarget.PRIORITY = aSource.Priority
            aTarget.LABEL_FORMAT = aSource.LabelFormat
            aTarget.DATE1 = aSource.Date1
            aTarget.DATE2 = aSource.Date2
            aTarget.DATE3 = aSource.Date3
            aTarget.DATE4 = aSource.Date4
            aTarget.DATE5 = aSource.Date5
            aTarget.ALLOW_ANY_ST = aSource.AllowAnySampleType
            aTarget.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            aTarget.HAS_FORMULAWORKBENCH = aSource.HasFormulaWorkbench
            aTarget.ALLOW_NEW_SC = aSource.AllowNewSample
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.RQ_CLASS = aSource.RequestClass
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.RequestHeaderDTO, aTarget As efm.RndvRq) As efm.RndvRq
            If aTarget Is Nothing Then aTarget = New efm.RndvRq()
            aTarget.DESCRIPTION = aSource.Description
            aTarget.RQ = aSource.ID.GetValueOrDefault()
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.DESCR_DOC = aSource.DescriptionDocument
            aTarget.DESCR_DOC_VERSION = aSource.DescriptionDocumentVersion
            aTarget.SAMPLING_DATE = aSource.SamplingDate
            aTarget.CREATION_DATE = aSource.CreationDate
            aTarget.CREATED_BY = aSource.CreatedBy
            aTarget.EXEC_START_DATE = aSource.ExecutionStartDate
            aTarget.EXEC_END_DATE = aSource.ExecutionEndDate
            aTarget.DUE_DATE = aSource.DueDate
            aTarget.PRIORITY = aSource.Priority
            aTarget.LABEL_FORMAT = aSource.LabelFormat
            aTarget.DATE1 = aSource.Date1
            aTarget.DATE2 = aSource.Date2
            aTarget.DATE3 = aSource.Date3
            aTarget.DATE4 = aSource.Date4
            aTarget.DATE5 = aSource.Date5
            aTarget.ALLOW_ANY_ST = aSource.AllowAnySampleType
            aTarget.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            aTarget.HAS_FORMULAWORKBENCH = aSource.HasFormulaWorkbench
            aTarget.ALLOW_NEW_SC = aSource.AllowNewSample
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.RQ_CLASS = aSource.RequestClass
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.RequestTemplateFullDTO, aTarget As efm.RndvRt) As efm.RndvRt
            If aTarget Is Nothing Then aTarget = New efm.RndvRt()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.RT = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.DESCR_DOC = aSource.DescriptionDocument
            aTarget.DESCR_DOC_VERSION = aSource.DescriptionDocumentVersion
            aTarget.IS_TEMPLATE = aSource.IsTemplate
            aTarget.CONFIRM_USERID = aSource.ConfirmUserId
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.PRIORITY = aSource.Priority
            aTarget.LABEL_FORMAT = aSource.LabelFormat
            aTarget.ALLOW_ANY_ST = aSource.AllowAnySampleType
            aTarget.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            aTarget.HAS_FORMULAWORKBENCH = aSource.HasFormulaWorkbench
            aTarget.ALLOW_NEW_SC = aSource.AllowNewSample
            aTarget.ADD_STPP = aSource.AddSampleTypeParameterProfile
            aTarget.PLANNED_RESPONSIBLE = aSource.PlannedResponsible
            aTarget.RQ_LC = aSource.RequestLifeCycle
            aTarget.RQ_LC_VERSION = aSource.RequestLifeCycleVersion
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.INHERIT_GK = aSource.InheritGroupKey
            aTarget.RT_CLASS = aSource.RequestTemplateClass
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.SS = aSource.Status
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.RequestTemplateInfoProfileFullDTO, aTarget As efm.RndvRtIp) As efm.RndvRtIp
            If aTarget Is Nothing Then aTarget = New efm.RndvRtIp()
            aTarget.RT = aSource.RT.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.IP = aSource.IP.GetValueOrDefault()
            aTarget.IP_VERSION = aSource.IP_Version
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.POSITION = aSource.Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.RequestTemplateSampleTypeFullDTO, aTarget As efm.RndvRtSt) As efm.RndvRtSt
            If aTarget Is Nothing Then aTarget = New efm.RndvRtSt()
            aTarget.RT = aSource.RT.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.ST = aSource.ST.GetValueOrDefault()
            aTarget.ST_VERSION = aSource.ST_Version
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.DELAY = aSource.Delay
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.POSITION = aSource.Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvAl, aTarget As bli.Belmebex.Model.AllergenDTO) As bli.Belmebex.Model.AllergenDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.AllergenDTO()
            aTarget.ID = aSource.AL
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Value = aSource.VALUE
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsSingleValued = aSource.SINGLE_VALUED
            aTarget.RunMode = aSource.RUN_MODE
            aTarget.Service = aSource.SERVICE
            aTarget.CfValue = aSource.CF_VALUE
            aTarget.DefaultValue = aSource.DEFAULT_VALUE
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.ValueListType = aSource.VALUE_LIST_TP
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvBomItemAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvChDpPa, aTarget As bli.Model.ChartDataPointParameterDTO) As bli.Model.ChartDataPointParameterDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ChartDataPointParameterDTO()
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.Sample = aSource.SC
            aTarget.Chart = aSource.CH
            aTarget.DatapointSequence = aSource.DATAPOINT_SEQ
            aTarget.MeasurementSequence = aSource.MEASURE_SEQ
            aTarget.XValueF = aSource.X_VALUE_F
            aTarget.XValueS = aSource.X_VALUE_S
            aTarget.XValueD = aSource.X_VALUE_D
            aTarget.DataPointValueF = aSource.DATAPOINT_VALUE_F
            aTarget.DataPointValueS = aSource.DATAPOINT_VALUE_S
            aTarget.DataPointLabel = aSource.DATAPOINT_LABEL
            aTarget.DataPointMarker = aSource.DATAPOINT_MARKER
            aTarget.ZValueF = aSource.Z_VALUE_F
            aTarget.ZValueS = aSource.Z_VALUE_S
            aTarget.DataPointRange = aSource.DATAPOINT_RANGE
            aTarget.Spec1 = aSource.SPEC1
            aTarget.Spec2 = aSource.SPEC2
            aTarget.Spec3 = aSource.SPEC3
            aTarget.Spec4 = aSource.SPEC4
            aTarget.Spec5 = aSource.SPEC5
            aTarget.Spec6 = aSource.SPEC6
            aTarget.Spec7 = aSource.SPEC7
            aTarget.Spec8 = aSource.SPEC8
            aTarget.Spec9 = aSource.SPEC9
            aTarget.Spec10 = aSource.SPEC10
            aTarget.Spec11 = aSource.SPEC11
            aTarget.Spec12 = aSource.SPEC12
            aTarget.Spec13 = aSource.SPEC13
            aTarget.Spec14 = aSource.SPEC14
            aTarget.Spec15 = aSource.SPEC15
            aTarget.Rule1Violated = aSource.RULE1_VIOLATED
            aTarget.Rule2Violated = aSource.RULE2_VIOLATED
            aTarget.Rule3Violated = aSource.RULE3_VIOLATED
            aTarget.Rule4Violated = aSource.RULE4_VIOLATED
            aTarget.Rule5Violated = aSource.RULE5_VIOLATED
            aTarget.Rule6Violated = aSource.RULE6_VIOLATED
            aTarget.Rule7Violated = aSource.RULE7_VIOLATED
            aTarget.Active = aSource.ACTIVE
            aTarget.SqcMin = aSource.SQC_MIN
            aTarget.SqcMax = aSource.SQC_MAX
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvCm, aTarget As bli.Model.CompetenceFullDTO) As bli.Model.CompetenceFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.CompetenceFullDTO()
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.ID = aSource.CM
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvCn, aTarget As bli.Model.ConditionDTO) As bli.Model.ConditionDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ConditionDTO()
            aTarget.ID = aSource.CN
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvComp, aTarget As bli.FWB.Model.FormulationComponentDTO) As bli.FWB.Model.FormulationComponentDTO
            If aTarget Is Nothing Then aTarget = New bli.FWB.Model.FormulationComponentDTO()
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.ID = aSource.ID
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.Declared = aSource.DECLARED
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvComp, aTarget As bli.FWB.Model.FormulationRolledupComponentDTO) As bli.FWB.Model.FormulationRolledupComponentDTO
            If aTarget Is Nothing Then aTarget = New bli.FWB.Model.FormulationRolledupComponentDTO()
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.ID = aSource.ID
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.Declared = aSource.DECLARED
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvContact, aTarget As bli.Model.ContactFullDTO) As bli.Model.ContactFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ContactFullDTO()
            aTarget.ID = aSource.CONTACT
            aTarget.ApplicationUser = aSource.APPLICATION_USER
            aTarget.PrimaryEmail = aSource.PRIMARY_EMAIL
            aTarget.Title = aSource.TITLE
            aTarget.Company = aSource.COMPANY
            aTarget.FunctionName = aSource.FUNCTION_NAME
            aTarget.PhoneNumber = aSource.PHONE_NUMBER
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.FirstName = aSource.FIRST_NAME
            aTarget.MiddleName = aSource.MIDDLE_NAME
            aTarget.LastName = aSource.LAST_NAME
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvContact, aTarget As bli.Model.ContactHeaderDTO) As bli.Model.ContactHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ContactHeaderDTO()
            aTarget.ID = aSource.CONTACT
            aTarget.ApplicationUser = aSource.APPLICATION_USER
            aTarget.PrimaryEmail = aSource.PRIMARY_EMAIL
            aTarget.Title = aSource.TITLE
            aTarget.Company = aSource.COMPANY
            aTarget.FunctionName = aSource.FUNCTION_NAME
            aTarget.PhoneNumber = aSource.PHONE_NUMBER
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.FirstName = aSource.FIRST_NAME
            aTarget.MiddleName = aSource.MIDDLE_NAME
            aTarget.LastName = aSource.LAST_NAME
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvCs, aTarget As bli.Model.ConditionSetFullDTO) As bli.Model.ConditionSetFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ConditionSetFullDTO()
            aTarget.ID = aSource.CS
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvCsCn, aTarget As bli.Model.ConditionSetConditionDTO) As bli.Model.ConditionSetConditionDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ConditionSetConditionDTO()
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvCy, aTarget As bli.Model.ChartTypeFullDTO) As bli.Model.ChartTypeFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ChartTypeFullDTO()
            aTarget.ID = aSource.CY
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.ChartTitle = aSource.CHART_TITLE
            aTarget.XAxisTitle = aSource.X_AXIS_TITLE
            aTarget.YAxisTitle = aSource.Y_AXIS_TITLE
            aTarget.YAxisUnit = aSource.Y_AXIS_UNIT
            aTarget.XLabel = aSource.X_LABEL
            aTarget.SortByX = aSource.SORT_BY_X
            aTarget.DatapointCount = aSource.DATAPOINT_CNT
            aTarget.DatapointUnit = aSource.DATAPOINT_UNIT
            aTarget.XrMeasurements = aSource.XR_MEASUREMENTS
            aTarget.XrMaxCharts = aSource.XR_MAX_CHARTS
            aTarget.AssignmentCustomFunction = aSource.ASSIGN_CF
            aTarget.ValidationCustomFunction = aSource.VALID_CF
            aTarget.VisualizationCustomFunction = aSource.VISUAL_CF
            aTarget.ValidSqcRule1 = aSource.VALID_SQC_RULE1
            aTarget.ValidSqcRule2 = aSource.VALID_SQC_RULE2
            aTarget.ValidSqcRule3 = aSource.VALID_SQC_RULE3
            aTarget.ValidSqcRule4 = aSource.VALID_SQC_RULE4
            aTarget.ValidSqcRule5 = aSource.VALID_SQC_RULE5
            aTarget.ValidSqcRule6 = aSource.VALID_SQC_RULE6
            aTarget.ValidSqcRule7 = aSource.VALID_SQC_RULE7
            aTarget.ChartLifeCycleID = aSource.CH_LC
            aTarget.ChartLifeCycleVersion = aSource.CH_LC_VERSION
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.ChartTypeClass = aSource.CY_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvCy, aTarget As bli.Model.ChartTypeHeaderDTO) As bli.Model.ChartTypeHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ChartTypeHeaderDTO()
            aTarget.ID = aSource.CY
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.ChartTitle = aSource.CHART_TITLE
            aTarget.XAxisTitle = aSource.X_AXIS_TITLE
            aTarget.YAxisTitle = aSource.Y_AXIS_TITLE
            aTarget.YAxisUnit = aSource.Y_AXIS_UNIT
            aTarget.XLabel = aSource.X_LABEL
            aTarget.SortByX = aSource.SORT_BY_X
            aTarget.DatapointCount = aSource.DATAPOINT_CNT
            aTarget.DatapointUnit = aSource.DATAPOINT_UNIT
            aTarget.XrMeasurements = aSource.XR_MEASUREMENTS
            aTarget.XrMaxCharts = aSource.XR_MAX_CHARTS
            aTarget.AssignmentCustomFunction = aSource.ASSIGN_CF
            aTarget.ValidationCustomFunction = aSource.VALID_CF
            aTarget.VisualizationCustomFunction = aSource.VISUAL_CF
            aTarget.ValidSqcRule1 = aSource.VALID_SQC_RULE1
            aTarget.ValidSqcRule2 = aSource.VALID_SQC_RULE2
            aTarget.ValidSqcRule3 = aSource.VALID_SQC_RULE3
            aTarget.ValidSqcRule4 = aSource.VALID_SQC_RULE4
            aTarget.ValidSqcRule5 = aSource.VALID_SQC_RULE5
            aTarget.ValidSqcRule6 = aSource.VALID_SQC_RULE6
            aTarget.ValidSqcRule7 = aSource.VALID_SQC_RULE7
            aTarget.ChartLifeCycleID = aSource.CH_LC
            aTarget.ChartLifeCycleVersion = aSource.CH_LC_VERSION
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.ChartTypeClass = aSource.CY_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvCyStyle, aTarget As bli.Model.StyleDto) As bli.Model.StyleDto
            If aTarget Is Nothing Then aTarget = New bli.Model.StyleDto()
            aTarget.PropertyName = aSource.PROP_NAME
            aTarget.PropertyValue = aSource.PROP_VALUE
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvDc, aTarget As bli.Model.DocumentDTO) As bli.Model.DocumentDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.DocumentDTO()
            aTarget.Data = aSource.DATA
            aTarget.ID = aSource.DC
            aTarget.Version = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Name = aSource.NAME
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.LastModified = aSource.LAST_MODIFIED
            aTarget.ToolTip = aSource.TOOLTIP
            aTarget.Url = aSource.URL
            aTarget.LastCheckoutBy = aSource.LAST_CHECKOUT_BY
            aTarget.LastCheckoutUrl = aSource.LAST_CHECKOUT_URL
            aTarget.CheckedOut = aSource.CHECKED_OUT
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.DocumentClass = aSource.DC_CLASS
            aTarget.DocumentTypeId = aSource.DC_TP
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.DataHash = aSource.DATA_HASH
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvDc, aTarget As bli.Model.DocumentHeaderDTO) As bli.Model.DocumentHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.DocumentHeaderDTO()
            aTarget.ID = aSource.DC
            aTarget.Version = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Name = aSource.NAME
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.LastModified = aSource.LAST_MODIFIED
            aTarget.ToolTip = aSource.TOOLTIP
            aTarget.Url = aSource.URL
            aTarget.LastCheckoutBy = aSource.LAST_CHECKOUT_BY
            aTarget.LastCheckoutUrl = aSource.LAST_CHECKOUT_URL
            aTarget.CheckedOut = aSource.CHECKED_OUT
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.DocumentClass = aSource.DC_CLASS
            aTarget.DocumentTypeId = aSource.DC_TP
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.DataHash = aSource.DATA_HASH
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvEq, aTarget As bli.Model.EquipmentFullDTO) As bli.Model.EquipmentFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EquipmentFullDTO()
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.ID = aSource.EQ
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.Category = aSource.CATEGORY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.SerialNumber = aSource.SERIAL_NO
            aTarget.Location = aSource.LO
            aTarget.Supplier = aSource.SUPPLIER
            aTarget.InvestmentCost = aSource.INVEST_COST
            aTarget.UsageCost = aSource.USAGE_COST
            aTarget.InServiceDate = aSource.IN_SERVICE_DATE
            aTarget.Usage = aSource.USAGE
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.WarningLevel = aSource.WARN_LEVEL
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvEq, aTarget As bli.Model.EquipmentHeaderDTO) As bli.Model.EquipmentHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EquipmentHeaderDTO()
            aTarget.ID = aSource.EQ
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.Category = aSource.CATEGORY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.SerialNumber = aSource.SERIAL_NO
            aTarget.Location = aSource.LO
            aTarget.Supplier = aSource.SUPPLIER
            aTarget.InvestmentCost = aSource.INVEST_COST
            aTarget.UsageCost = aSource.USAGE_COST
            aTarget.InServiceDate = aSource.IN_SERVICE_DATE
            aTarget.Usage = aSource.USAGE
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.WarningLevel = aSource.WARN_LEVEL
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvEqCt, aTarget As bli.Model.EquipmentConstantDTO) As bli.Model.EquipmentConstantDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EquipmentConstantDTO()
            aTarget.EquipmentId = aSource.EQ
            aTarget.Sequence = aSource.SEQ
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.Sample = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.Method = aSource.ME
            aTarget.MethodNode = aSource.MENODE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvEqEqTp, aTarget As bli.Model.EquipmentTypeLinkDTO) As bli.Model.EquipmentTypeLinkDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EquipmentTypeLinkDTO()
            aTarget.EQ_TP = aSource.EQ_TP
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvEqInt, aTarget As bli.InterventionDTO) As bli.InterventionDTO
            If aTarget Is Nothing Then aTarget = New bli.InterventionDTO()
            aTarget.EquipmentId = aSource.EQ
            aTarget.Version = aSource.VERSION
            aTarget.InterventionId = aSource.INTERVENTION
            aTarget.Sequence = aSource.SEQ
            aTarget.Severity = aSource.SEVERITY
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CalValue = aSource.CAL_VAL.GetValueOrDefault()
            aTarget.CalCost = aSource.CAL_COST
            aTarget.CalTimeValue = aSource.CAL_TIME_VAL.GetValueOrDefault()
            aTarget.CalTimeUnit = aSource.CAL_TIME_UNIT
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.GraceValue = aSource.GRACE_VAL.GetValueOrDefault()
            aTarget.GraceUnit = aSource.GRACE_UNIT
            aTarget.WarningLevel = aSource.WARN_LEVEL.GetValueOrDefault()
            aTarget.WarningUpfront = aSource.WARN_UPFRONT
            aTarget.WarningGrace = aSource.WARN_GRACE
            aTarget.UpfrontValue = aSource.UPFRONT_VAL.GetValueOrDefault()
            aTarget.UpfrontUnit = aSource.UPFRONT_UNIT
            aTarget.SampleType = aSource.ST
            aTarget.SampleTypeVersion = aSource.ST_VERSION
            aTarget.MethodDefinition = aSource.MT
            aTarget.MethodDefinitionVersion = aSource.MT_VERSION
            aTarget.Sample = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.Method = aSource.ME
            aTarget.MethodNode = aSource.MENODE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvEqMr, aTarget As bli.Model.MeasurementRangesDTO) As bli.Model.MeasurementRangesDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MeasurementRangesDTO()
            aTarget.LDtct = aSource.L_DETECTION_LIMIT
            aTarget.LDtrm = aSource.L_DETERM_LIMIT
            aTarget.HDtrm = aSource.H_DETERM_LIMIT
            aTarget.HDtct = aSource.H_DETECTION_LIMIT
            aTarget.Unit = aSource.UNIT
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvEqTp, aTarget As bli.Model.EquipmentTypeFullDTO) As bli.Model.EquipmentTypeFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EquipmentTypeFullDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvEt, aTarget As bli.Model.EventTemplateFullDTO) As bli.Model.EventTemplateFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EventTemplateFullDTO()
            aTarget.ID = aSource.ET
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Color = aSource.COLOR
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvFmBomHeader, aTarget As bli.FWB.Model.FormulationBomHeaderDTO) As bli.FWB.Model.FormulationBomHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.FWB.Model.FormulationBomHeaderDTO()
            aTarget.Request = aSource.RQ
            aTarget.Location = aSource.LO
            aTarget.Alternative = aSource.ALTERNATIVE
            aTarget.BomUsage = aSource.BOM_USAGE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvFn, aTarget As bli.Belmebex.Model.ComponentFunctionDTO) As bli.Belmebex.Model.ComponentFunctionDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.ComponentFunctionDTO()
            aTarget.ID = aSource.FN
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvGr, aTarget As bli.Belmebex.Model.ComponentGroupDTO) As bli.Belmebex.Model.ComponentGroupDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.ComponentGroupDTO()
            aTarget.ID = aSource.GR
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvIe, aTarget As bli.Model.InfoFieldFullDTO) As bli.Model.InfoFieldFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldFullDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Align = aSource.ALIGN
            aTarget.Format = aSource.FORMAT
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.InfoFieldClass = aSource.IE_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.SampleLifeCycleID = aSource.SC_LC
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.DefaultValueType = aSource.DEF_VAL_TP
            aTarget.ValidationCF = aSource.VALID_CF
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvIp, aTarget As bli.InfoProfileFullDTO) As bli.InfoProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.InfoProfileFullDTO()
            aTarget.ID = aSource.IP
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.WinSizeX = aSource.WINSIZE_X
            aTarget.WinSizeY = aSource.WINSIZE_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.InfoProfileClass = aSource.IP_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.SampleLifeCycleID = aSource.SC_LC
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvIp, aTarget As bli.InfoProfileHeaderDTO) As bli.InfoProfileHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.InfoProfileHeaderDTO()
            aTarget.ID = aSource.IP
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.WinSizeX = aSource.WINSIZE_X
            aTarget.WinSizeY = aSource.WINSIZE_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.InfoProfileClass = aSource.IP_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.SampleLifeCycleID = aSource.SC_LC
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvIpIe, aTarget As bli.Model.InfoProfileInfoFieldDefinitionFullDTO) As bli.Model.InfoProfileInfoFieldDefinitionFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoProfileInfoFieldDefinitionFullDTO()
            aTarget.IP = aSource.IP
            aTarget.Version = aSource.VERSION
            aTarget.IE = aSource.IE
            aTarget.IE_Version = aSource.IE_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.DefaultValueType = aSource.DEF_VAL_TP
            aTarget.IE_Value = aSource.IEVALUE
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvIpIe, aTarget As bli.Model.InfoProfileInfoFieldDefinitionHeaderDTO) As bli.Model.InfoProfileInfoFieldDefinitionHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoProfileInfoFieldDefinitionHeaderDTO()
            aTarget.IP = aSource.IP
            aTarget.Version = aSource.VERSION
            aTarget.IE = aSource.IE
            aTarget.IE_Version = aSource.IE_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.DefaultValueType = aSource.DEF_VAL_TP
            aTarget.IE_Value = aSource.IEVALUE
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvLc, aTarget As bli.Model.LifeCycleDTO) As bli.Model.LifeCycleDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LifeCycleDTO()
            aTarget.ID = aSource.LC
            aTarget.Name = aSource.NAME
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Version = aSource.VERSION
            aTarget.StatusAfterReanalysis = aSource.SS_AFTER_REANALYSIS
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycleDescription = aSource.LC_DESC
            aTarget.Status = aSource.SS
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.Active = aSource.ACTIVE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvLc, aTarget As bli.Model.LifeCycleFullDTO) As bli.Model.LifeCycleFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LifeCycleFullDTO()
            aTarget.ID = aSource.LC
            aTarget.Name = aSource.NAME
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Version = aSource.VERSION
            aTarget.StatusAfterReanalysis = aSource.SS_AFTER_REANALYSIS
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycleDescription = aSource.LC_DESC
            aTarget.Status = aSource.SS
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.Active = aSource.ACTIVE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvLcSs, aTarget As bli.Model.LifeCycleStatusDTO) As bli.Model.LifeCycleStatusDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LifeCycleStatusDTO()
            aTarget.LifeCycleId = aSource.LC
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.MaximumDelayUnit = aSource.MAX_DELAY_UNIT
            aTarget.ID = aSource.SS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvLo, aTarget As bli.Model.LocationFullDTO) As bli.Model.LocationFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationFullDTO()
            aTarget.ID = aSource.LO
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LocationType = aSource.LO_TYPE
            aTarget.TimeZone = aSource.TIMEZONE
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvLo, aTarget As bli.Model.LocationHeaderDTO) As bli.Model.LocationHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationHeaderDTO()
            aTarget.ID = aSource.LO
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LocationType = aSource.LO_TYPE
            aTarget.TimeZone = aSource.TIMEZONE
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvLoType, aTarget As bli.Model.LocationTypeDTO) As bli.Model.LocationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationTypeDTO()
            aTarget.Description = aSource.DESCRIPTION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.GUID = aSource.GUID
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvLu, aTarget As bli.Model.LookUpDTO) As bli.Model.LookUpDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LookUpDTO()
            aTarget.LookUp = aSource.LU
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvLy, aTarget As bli.Model.LayoutHeaderDTO) As bli.Model.LayoutHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LayoutHeaderDTO()
            aTarget.ID = aSource.LY
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.LayoutType = aSource.LY_TP
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvMt, aTarget As bli.Model.MethodDefinitionFullDTO) As bli.Model.MethodDefinitionFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MethodDefinitionFullDTO()
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.AutoCreateCells = aSource.AUTO_CREATE_CELLS
            aTarget.Executor = aSource.EXECUTOR
            aTarget.Format = aSource.FORMAT
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Unit = aSource.UNIT
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.ConfirmComplete = aSource.CONFIRM_COMPLETE
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvMt, aTarget As bli.Model.MethodDefinitionHeaderDTO) As bli.Model.MethodDefinitionHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MethodDefinitionHeaderDTO()
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.AutoCreateCells = aSource.AUTO_CREATE_CELLS
            aTarget.Executor = aSource.EXECUTOR
            aTarget.Format = aSource.FORMAT
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Unit = aSource.UNIT
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.ConfirmComplete = aSource.CONFIRM_COMPLETE
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvMt, aTarget As bli.Model.MixedMethodDTO) As bli.Model.MixedMethodDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MixedMethodDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.MethodDefinition = aSource.MT
            aTarget.Description = aSource.DESCRIPTION
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.AccessRight = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvMtCell, aTarget As bli.Model.MethodDefinitionMethodCellDTO) As bli.Model.MethodDefinitionMethodCellDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MethodDefinitionMethodCellDTO()
            aTarget.ColumnGroup = aSource.COL_GROUP
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.CellId = aSource.CELL
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.CellType = aSource.CELL_TP
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.Align = aSource.ALIGN
            aTarget.WinSizeX = aSource.WINSIZE_X
            aTarget.WinSizeY = aSource.WINSIZE_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.InputType = aSource.INPUT_TP
            aTarget.SaveType = aSource.SAVE_TP
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.Dilution = aSource.DILUTION
            aTarget.CalculationType = aSource.CALC_TP
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.MaxX = aSource.MAX_X
            aTarget.MaxY = aSource.MAX_Y
            aTarget.MultiSelected = aSource.MULTI_SELECT
            aTarget.Version = aSource.VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.InputPP = aSource.INPUT_PP
            aTarget.InputPPVersion = aSource.INPUT_PP_VERSION
            aTarget.InputPR = aSource.INPUT_PR
            aTarget.InputPRVersion = aSource.INPUT_PR_VERSION
            aTarget.InputMT = aSource.INPUT_MT
            aTarget.InputMTVersion = aSource.INPUT_MT_VERSION
            aTarget.InputSource = aSource.INPUT_SOURCE
            aTarget.SavePP = aSource.SAVE_PP
            aTarget.SavePPVersion = aSource.SAVE_PP_VERSION
            aTarget.SavePR = aSource.SAVE_PR
            aTarget.SavePRVersion = aSource.SAVE_PR_VERSION
            aTarget.SaveMT = aSource.SAVE_MT
            aTarget.SaveMTVersion = aSource.SAVE_MT_VERSION
            aTarget.SaveID = aSource.SAVE_ID
            aTarget.SaveResultColumn = aSource.SAVE_RESULT_COLUMN
            aTarget.SaveUnitColumn = aSource.SAVE_UNIT_COLUMN
            aTarget.SaveColumnHasHeader = aSource.SAVE_COLUMN_HASHEADER
            aTarget.CreateNew = aSource.CREATE_NEW
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.LayoutId = aSource.LY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvMtCellEqTp, aTarget As bli.Model.EquipmentTypeLinkDTO) As bli.Model.EquipmentTypeLinkDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EquipmentTypeLinkDTO()
            aTarget.EQ_TP = aSource.EQ_TP
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvMtCm, aTarget As bli.Model.CompetenceFullDTO) As bli.Model.CompetenceFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.CompetenceFullDTO()
            aTarget.ID = aSource.CM
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvMtEqTp, aTarget As bli.Model.EquipmentTypeLinkDTO) As bli.Model.EquipmentTypeLinkDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EquipmentTypeLinkDTO()
            aTarget.EQ_TP = aSource.EQ_TP
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvMtMr, aTarget As bli.Model.MeasurementRangesDTO) As bli.Model.MeasurementRangesDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MeasurementRangesDTO()
            aTarget.LDtct = aSource.L_DETECTION_LIMIT
            aTarget.LDtrm = aSource.L_DETERM_LIMIT
            aTarget.HDtrm = aSource.H_DETERM_LIMIT
            aTarget.HDtct = aSource.H_DETECTION_LIMIT
            aTarget.Unit = aSource.UNIT
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPl, aTarget As bli.Model.PlateForSampleAssignmentDTO) As bli.Model.PlateForSampleAssignmentDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateForSampleAssignmentDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPl, aTarget As bli.Model.PlateFullDTO) As bli.Model.PlateFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateFullDTO()
            aTarget.ID = aSource.PL
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.PlateHeaderCF = aSource.PLATEHEADER_CF
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.DueDate = aSource.DUE_DATE
            aTarget.Priority = aSource.PRIORITY
            aTarget.Date1 = aSource.DATE1
            aTarget.Date2 = aSource.DATE2
            aTarget.Date3 = aSource.DATE3
            aTarget.Date4 = aSource.DATE4
            aTarget.Date5 = aSource.DATE5
            aTarget.Responsible = aSource.RESPONSIBLE
            aTarget.Complete = aSource.COMPLETE
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.WellAssignmentLayoutId = aSource.WELL_ASSIGNMENT_LY.GetValueOrDefault()
            aTarget.WellAssignmentLayoutVersion = aSource.WELL_ASSIGNMENT_LY_VERSION.GetValueOrDefault()
            aTarget.WellDataEntryLayoutId = aSource.WELL_DATA_ENTRY_LY.GetValueOrDefault()
            aTarget.WellDataEntryLayoutVersion = aSource.WELL_DATA_ENTRY_LY_VERSION.GetValueOrDefault()
            aTarget.WellValidationLayoutId = aSource.WELL_VALIDATION_LY.GetValueOrDefault()
            aTarget.WellValidationLayoutVersion = aSource.WELL_VALIDATION_LY_VERSION.GetValueOrDefault()
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPl, aTarget As bli.Model.PlateHeaderDTO) As bli.Model.PlateHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateHeaderDTO()
            aTarget.ID = aSource.PL
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.PlateHeaderCF = aSource.PLATEHEADER_CF
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.DueDate = aSource.DUE_DATE
            aTarget.Priority = aSource.PRIORITY
            aTarget.Date1 = aSource.DATE1
            aTarget.Date2 = aSource.DATE2
            aTarget.Date3 = aSource.DATE3
            aTarget.Date4 = aSource.DATE4
            aTarget.Date5 = aSource.DATE5
            aTarget.Responsible = aSource.RESPONSIBLE
            aTarget.Complete = aSource.COMPLETE
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.WellAssignmentLayoutId = aSource.WELL_ASSIGNMENT_LY.GetValueOrDefault()
            aTarget.WellAssignmentLayoutVersion = aSource.WELL_ASSIGNMENT_LY_VERSION.GetValueOrDefault()
            aTarget.WellDataEntryLayoutId = aSource.WELL_DATA_ENTRY_LY.GetValueOrDefault()
            aTarget.WellDataEntryLayoutVersion = aSource.WELL_DATA_ENTRY_LY_VERSION.GetValueOrDefault()
            aTarget.WellValidationLayoutId = aSource.WELL_VALIDATION_LY.GetValueOrDefault()
            aTarget.WellValidationLayoutVersion = aSource.WELL_VALIDATION_LY_VERSION.GetValueOrDefault()
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPlIc, aTarget As bli.Model.InfoCardFullDTO) As bli.Model.InfoCardFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoCardFullDTO()
            aTarget.ID = aSource.IC
            aTarget.InfoProfileVersion = aSource.IP_VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.IsManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.InfoCardClass = aSource.IC_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AccessRight = aSource.AR
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPlIcAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPlIi, aTarget As bli.Model.InfoFieldDTO) As bli.Model.InfoFieldDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldDTO()
            aTarget.InfoCard = aSource.IC
            aTarget.ID = aSource.II
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPlIi, aTarget As bli.Model.InfoFieldFullDTO) As bli.Model.InfoFieldFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldFullDTO()
            aTarget.InfoCard = aSource.IC
            aTarget.ID = aSource.II
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPlt, aTarget As bli.Model.PlateTypeForAssignmentDTO) As bli.Model.PlateTypeForAssignmentDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateTypeForAssignmentDTO()
            aTarget.Id = aSource.ID
            aTarget.Version = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPlt, aTarget As bli.Model.PlateTypeFullDTO) As bli.Model.PlateTypeFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateTypeFullDTO()
            aTarget.ID = aSource.PT
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.WellAssignmentLayout = aSource.WELL_ASSIGNMENT_LY
            aTarget.WellAssignmentLayoutVersion = aSource.WELL_ASSIGNMENT_LY_VERSION
            aTarget.WellDataEntryLayout = aSource.WELL_DATA_ENTRY_LY
            aTarget.WellDataEntryLayoutVersion = aSource.WELL_DATA_ENTRY_LY_VERSION
            aTarget.WellValidationLayout = aSource.WELL_VALIDATION_LY
            aTarget.WellValidationLayoutVersion = aSource.WELL_VALIDATION_LY_VERSION
            aTarget.PlateHeaderCF = aSource.PLATEHEADER_CF
            aTarget.FillingPatternCF = aSource.FILLING_PATTERN_CF
            aTarget.ResultValidationCF = aSource.RESULTVALIDATION_CF
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPltIp, aTarget As bli.PlateTypeInfoProfileFullDTO) As bli.PlateTypeInfoProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.PlateTypeInfoProfileFullDTO()
            aTarget.PT = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPltIp, aTarget As bli.PlateTypeInfoProfileHeaderDTO) As bli.PlateTypeInfoProfileHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.PlateTypeInfoProfileHeaderDTO()
            aTarget.PT = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPltMtCells, aTarget As bli.Model.PlateTypeWellCellDTO) As bli.Model.PlateTypeWellCellDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateTypeWellCellDTO()
            aTarget.Cell = aSource.CELL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPltWell, aTarget As bli.Model.PlateTypeWellDTO) As bli.Model.PlateTypeWellDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateTypeWellDTO()
            aTarget.WellType = aSource.WELL_TP.GetValueOrDefault()
            aTarget.Identification = aSource.IDENTIFICATION.GetValueOrDefault()
            aTarget.MethodDefinitionId = aSource.MT.GetValueOrDefault()
            aTarget.MethodDefinitionVersion = aSource.MT_VERSION.GetValueOrDefault()
            aTarget.SampleTypeId = aSource.ST.GetValueOrDefault()
            aTarget.SampleTypeVersion = aSource.ST_VERSION.GetValueOrDefault()
            aTarget.FixedPosition = aSource.FIXED_POSITION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPp, aTarget As bli.Model.MixedParameterGroupDTO) As bli.Model.MixedParameterGroupDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MixedParameterGroupDTO()
            aTarget.ParameterProfileId = aSource.PP
            aTarget.ConfirmAssign = aSource.CONFIRM_ASSIGN
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPp, aTarget As bli.Model.ParameterProfileFullDTO) As bli.Model.ParameterProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterProfileFullDTO()
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Format = aSource.FORMAT
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.ConfirmAssignment = aSource.CONFIRM_ASSIGN
            aTarget.NeverCreateMethods = aSource.NEVER_CREATE_METHODS
            aTarget.SampleLifeCycleID = aSource.SC_LC
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPp, aTarget As bli.Model.ParameterProfileHeaderDTO) As bli.Model.ParameterProfileHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterProfileHeaderDTO()
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Format = aSource.FORMAT
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.ConfirmAssignment = aSource.CONFIRM_ASSIGN
            aTarget.NeverCreateMethods = aSource.NEVER_CREATE_METHODS
            aTarget.SampleLifeCycleID = aSource.SC_LC
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPpPr, aTarget As bli.Model.ParameterProfileParameterDefinitionFullDTO) As bli.Model.ParameterProfileParameterDefinitionFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterProfileParameterDefinitionFullDTO()
            aTarget.PP = aSource.PP
            aTarget.Version = aSource.VERSION
            aTarget.PR = aSource.PR
            aTarget.PR_Version = aSource.PR_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.NrMeasure = aSource.NR_MEASUR
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.AllowAdd = aSource.ALLOW_ADD
            aTarget.IsPP = aSource.IS_PP
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.MT = aSource.MT
            aTarget.MT_Version = aSource.MT_VERSION
            aTarget.MT_Nr_Measure = aSource.MT_NR_MEASUR
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPr, aTarget As bli.Model.MixedParameterDTO) As bli.Model.MixedParameterDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MixedParameterDTO()
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.ParameterDefinition = aSource.PR
            aTarget.ParameterDefinitionVersion = aSource.PR_VERSION
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPr, aTarget As bli.Model.ParameterDefinitionFullDTO) As bli.Model.ParameterDefinitionFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterDefinitionFullDTO()
            aTarget.ID = aSource.PR
            aTarget.ObjectVersion = aSource.PR_VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.DefaultValue = aSource.DEF_VAL
            aTarget.DefaultValueType = aSource.DEF_VAL_TP
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.SampleLifeCycleID = aSource.SC_LC
            aTarget.AlarmOrder = aSource.ALARM_ORDER
            aTarget.SetASpecs = aSource.SETA_SPECS
            aTarget.SetATarget = aSource.SETA_TARGET
            aTarget.SetBSpecs = aSource.SETB_SPECS
            aTarget.SetBTarget = aSource.SETB_TARGET
            aTarget.SetCSpecs = aSource.SETC_SPECS
            aTarget.SetCTarget = aSource.SETC_TARGET
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.CalculationMethod = aSource.CALC_METHOD
            aTarget.CalculationCustomFunction = aSource.CALC_CF
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPr, aTarget As bli.Model.ParameterDefinitionHeaderDTO) As bli.Model.ParameterDefinitionHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterDefinitionHeaderDTO()
            aTarget.ID = aSource.PR
            aTarget.ObjectVersion = aSource.PR_VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.DefaultValue = aSource.DEF_VAL
            aTarget.DefaultValueType = aSource.DEF_VAL_TP
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.SampleLifeCycleID = aSource.SC_LC
            aTarget.AlarmOrder = aSource.ALARM_ORDER
            aTarget.SetASpecs = aSource.SETA_SPECS
            aTarget.SetATarget = aSource.SETA_TARGET
            aTarget.SetBSpecs = aSource.SETB_SPECS
            aTarget.SetBTarget = aSource.SETB_TARGET
            aTarget.SetCSpecs = aSource.SETC_SPECS
            aTarget.SetCTarget = aSource.SETC_TARGET
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.CalculationMethod = aSource.CALC_METHOD
            aTarget.CalculationCustomFunction = aSource.CALC_CF
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPrCy, aTarget As bli.Model.ParameterDefinitionChartTypeDTO) As bli.Model.ParameterDefinitionChartTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterDefinitionChartTypeDTO()
            aTarget.ParameterDefinition = aSource.PR
            aTarget.Version = aSource.VERSION
            aTarget.ChartTypeId = aSource.CY
            aTarget.ChartTypeVersion = aSource.CY_VERSION
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPrMt, aTarget As bli.ParameterDefinitionMethodDefinitionFullDTO) As bli.ParameterDefinitionMethodDefinitionFullDTO
            If aTarget Is Nothing Then aTarget = New bli.ParameterDefinitionMethodDefinitionFullDTO()
            aTarget.PR = aSource.PR
            aTarget.Version = aSource.VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.NrMeasure = aSource.NR_MEASUR
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.AllowAdd = aSource.ALLOW_ADD
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.MT = aSource.MT
            aTarget.MT_Version = aSource.MT_VERSION
            aTarget.IgnoreOther = aSource.IGNORE_OTHER
            aTarget.Accuracy = aSource.ACCURACY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPrMt, aTarget As bli.ParameterDefinitionMethodDefinitionHeaderDTO) As bli.ParameterDefinitionMethodDefinitionHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.ParameterDefinitionMethodDefinitionHeaderDTO()
            aTarget.PR = aSource.PR
            aTarget.Version = aSource.VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.NrMeasure = aSource.NR_MEASUR
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.AllowAdd = aSource.ALLOW_ADD
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.MT = aSource.MT
            aTarget.MT_Version = aSource.MT_VERSION
            aTarget.IgnoreOther = aSource.IGNORE_OTHER
            aTarget.Accuracy = aSource.ACCURACY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPt, aTarget As bli.Model.ProtocolFullDTO) As bli.Model.ProtocolFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolFullDTO()
            aTarget.Status = aSource.SS
            aTarget.ID = aSource.PT
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Active = aSource.ACTIVE
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.ConfirmUserId = aSource.CONFIRM_USERID
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.LabelFormat = aSource.LABEL_FORMAT
            aTarget.PlannedResponsible = aSource.PLANNED_RESPONSIBLE
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPt, aTarget As bli.Model.ProtocolHeaderDTO) As bli.Model.ProtocolHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolHeaderDTO()
            aTarget.Status = aSource.SS
            aTarget.ID = aSource.PT
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Active = aSource.ACTIVE
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.ConfirmUserId = aSource.CONFIRM_USERID
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.LabelFormat = aSource.LABEL_FORMAT
            aTarget.PlannedResponsible = aSource.PLANNED_RESPONSIBLE
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPtCellIp, aTarget As bli.Model.ProtocolCellInfoProfileDTO) As bli.Model.ProtocolCellInfoProfileDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolCellInfoProfileDTO()
            aTarget.Protocol = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.InfoProfile = aSource.IP
            aTarget.InfoProfileVersion = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPtCellSt, aTarget As bli.Model.ProtocolCellSampleTypeFullDTO) As bli.Model.ProtocolCellSampleTypeFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolCellSampleTypeFullDTO()
            aTarget.Protocol = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.SampleType = aSource.ST
            aTarget.SampleTypeVersion = aSource.ST_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.SampleLifeCycle = aSource.SC_LC
            aTarget.SampleLifeCycleVersion = aSource.SC_LC_VERSION
            aTarget.AddStPp = aSource.ADD_STPP
            aTarget.AddStIp = aSource.ADD_STIP
            aTarget.InheritAttribute = aSource.INHERIT_AU
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPtCs, aTarget As bli.Model.ProtocolConditionSetDTO) As bli.Model.ProtocolConditionSetDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolConditionSetDTO()
            aTarget.Protocol = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.Description = aSource.DESCRIPTION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPtCsCn, aTarget As bli.Model.ProtocolConditionSetConditionDTO) As bli.Model.ProtocolConditionSetConditionDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolConditionSetConditionDTO()
            aTarget.Protocol = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPtTp, aTarget As bli.Model.ProtocolTimePointDTO) As bli.Model.ProtocolTimePointDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolTimePointDTO()
            aTarget.Protocol = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.AllowUpfront = aSource.ALLOW_UPFRONT
            aTarget.AllowUpfrontUnit = aSource.ALLOW_UPFRONT_UNIT
            aTarget.AllowOverdue = aSource.ALLOW_OVERDUE
            aTarget.AllowOverdueUnit = aSource.ALLOW_OVERDUE_UNIT
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvReg, aTarget As bli.Belmebex.Model.RegulationDTO) As bli.Belmebex.Model.RegulationDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.RegulationDTO()
            aTarget.ID = aSource.REG
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRq, aTarget As bli.Model.RequestForPlateAssignmentDTO) As bli.Model.RequestForPlateAssignmentDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.RequestForPlateAssignmentDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRq, aTarget As bli.Model.RequestFullDTO) As bli.Model.RequestFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.RequestFullDTO()
            aTarget.ID = aSource.RQ
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.SamplingDate = aSource.SAMPLING_DATE
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.RequestClass = aSource.RQ_CLASS
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.DueDate = aSource.DUE_DATE
            aTarget.Date1 = aSource.DATE1
            aTarget.Date2 = aSource.DATE2
            aTarget.Date3 = aSource.DATE3
            aTarget.Date4 = aSource.DATE4
            aTarget.Date5 = aSource.DATE5
            aTarget.AllowAnySampleType = aSource.ALLOW_ANY_ST
            aTarget.AllowNewSample = aSource.ALLOW_NEW_SC
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.HasFormulaWorkbench = aSource.HAS_FORMULAWORKBENCH
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.Priority = aSource.PRIORITY
            aTarget.LabelFormat = aSource.LABEL_FORMAT
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRq, aTarget As bli.Model.RequestHeaderDTO) As bli.Model.RequestHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.RequestHeaderDTO()
            aTarget.ID = aSource.RQ
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.SamplingDate = aSource.SAMPLING_DATE
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.RequestClass = aSource.RQ_CLASS
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.DueDate = aSource.DUE_DATE
            aTarget.Date1 = aSource.DATE1
            aTarget.Date2 = aSource.DATE2
            aTarget.Date3 = aSource.DATE3
            aTarget.Date4 = aSource.DATE4
            aTarget.Date5 = aSource.DATE5
            aTarget.AllowAnySampleType = aSource.ALLOW_ANY_ST
            aTarget.AllowNewSample = aSource.ALLOW_NEW_SC
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.HasFormulaWorkbench = aSource.HAS_FORMULAWORKBENCH
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.Priority = aSource.PRIORITY
            aTarget.LabelFormat = aSource.LABEL_FORMAT
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRqAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRqIc, aTarget As bli.Model.InfoCardFullDTO) As bli.Model.InfoCardFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoCardFullDTO()
            aTarget.ID = aSource.IC
            aTarget.InfoProfileVersion = aSource.IP_VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.IsManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.InfoCardClass = aSource.IC_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AccessRight = aSource.AR
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRqIcAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRqIi, aTarget As bli.Model.InfoFieldDTO) As bli.Model.InfoFieldDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldDTO()
            aTarget.InfoCard = aSource.IC
            aTarget.ID = aSource.II
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRqIi, aTarget As bli.Model.InfoFieldFullDTO) As bli.Model.InfoFieldFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldFullDTO()
            aTarget.InfoCard = aSource.IC
            aTarget.ID = aSource.II
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRqLo, aTarget As bli.Model.LocationTypeDTO) As bli.Model.LocationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationTypeDTO()
            aTarget.ID = aSource.LO
            aTarget.Sequence = aSource.SEQUENCE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRt, aTarget As bli.Model.RequestTemplateFullDTO) As bli.Model.RequestTemplateFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.RequestTemplateFullDTO()
            aTarget.ID = aSource.RT
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.ConfirmUserId = aSource.CONFIRM_USERID
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.Priority = aSource.PRIORITY
            aTarget.LabelFormat = aSource.LABEL_FORMAT
            aTarget.AllowAnySampleType = aSource.ALLOW_ANY_ST
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.HasFormulaWorkbench = aSource.HAS_FORMULAWORKBENCH
            aTarget.AllowNewSample = aSource.ALLOW_NEW_SC
            aTarget.AddSampleTypeParameterProfile = aSource.ADD_STPP
            aTarget.PlannedResponsible = aSource.PLANNED_RESPONSIBLE
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.RequestLifeCycle = aSource.RQ_LC
            aTarget.RequestLifeCycleVersion = aSource.RQ_LC_VERSION
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.InheritGroupKey = aSource.INHERIT_GK
            aTarget.RequestTemplateClass = aSource.RT_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRt, aTarget As bli.Model.RequestTypeForPlateDTO) As bli.Model.RequestTypeForPlateDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.RequestTypeForPlateDTO()
            aTarget.Id = aSource.ID
            aTarget.Version = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRtIp, aTarget As bli.RequestTemplateInfoProfileFullDTO) As bli.RequestTemplateInfoProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.RequestTemplateInfoProfileFullDTO()
            aTarget.RT = aSource.RT
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRtIp, aTarget As bli.RequestTemplateInfoProfileHeaderDTO) As bli.RequestTemplateInfoProfileHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.RequestTemplateInfoProfileHeaderDTO()
            aTarget.RT = aSource.RT
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRtLo, aTarget As bli.Model.LocationTypeDTO) As bli.Model.LocationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationTypeDTO()
            aTarget.ID = aSource.LO
            aTarget.Sequence = aSource.SEQUENCE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRtRt, aTarget As bli.RequestTemplateRequestTemplateFullDTO) As bli.RequestTemplateRequestTemplateFullDTO
            If aTarget Is Nothing Then aTarget = New bli.RequestTemplateRequestTemplateFullDTO()
            aTarget.RT = aSource.RT
            aTarget.Version = aSource.VERSION
            aTarget.RT_Child = aSource.RT_CHILD
            aTarget.RT_Child_Version = aSource.RT_CHILD_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.NrPlannedRq = aSource.NR_PLANNED_RQ
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRtSt, aTarget As bli.Model.RequestTemplateSampleTypeFullDTO) As bli.Model.RequestTemplateSampleTypeFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.RequestTemplateSampleTypeFullDTO()
            aTarget.RT = aSource.RT
            aTarget.Version = aSource.VERSION
            aTarget.ST = aSource.ST
            aTarget.ST_Version = aSource.ST_VERSION
            aTarget.Delay = aSource.DELAY
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRtSt, aTarget As bli.Model.RequestTemplateSampleTypeHeaderDTO) As bli.Model.RequestTemplateSampleTypeHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.RequestTemplateSampleTypeHeaderDTO()
            aTarget.RT = aSource.RT
            aTarget.Version = aSource.VERSION
            aTarget.ST = aSource.ST
            aTarget.ST_Version = aSource.ST_VERSION
            aTarget.Delay = aSource.DELAY
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRtStAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            aTarget.Sequence = aSource.SEQ
            aTarget.Format = aSource.Format
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSc, aTarget As bli.Model.SampleFullDTO) As bli.Model.SampleFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SampleFullDTO()
            aTarget.ID = aSource.SC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.ShelfLifeValue = aSource.SHELF_LIFE_VAL
            aTarget.ShelfLifeUnit = aSource.SHELF_LIFE_UNIT
            aTarget.SamplingDate = aSource.SAMPLING_DATE
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.Priority = aSource.PRIORITY
            aTarget.LabelFormat = aSource.LABEL_FORMAT
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.AllowAnyParameterProfile = aSource.ALLOW_ANY_PP
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.SampleClass = aSource.SC_CLASS
            aTarget.Date1 = aSource.DATE1
            aTarget.Date2 = aSource.DATE2
            aTarget.Date3 = aSource.DATE3
            aTarget.Date4 = aSource.DATE4
            aTarget.Date5 = aSource.DATE5
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.IsIntervention = aSource.IS_INTERVENTION
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSc, aTarget As bli.Model.SampleHeaderDTO) As bli.Model.SampleHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SampleHeaderDTO()
            aTarget.ID = aSource.SC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.ShelfLifeValue = aSource.SHELF_LIFE_VAL
            aTarget.ShelfLifeUnit = aSource.SHELF_LIFE_UNIT
            aTarget.SamplingDate = aSource.SAMPLING_DATE
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.Priority = aSource.PRIORITY
            aTarget.LabelFormat = aSource.LABEL_FORMAT
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.AllowAnyParameterProfile = aSource.ALLOW_ANY_PP
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.SampleClass = aSource.SC_CLASS
            aTarget.Date1 = aSource.DATE1
            aTarget.Date2 = aSource.DATE2
            aTarget.Date3 = aSource.DATE3
            aTarget.Date4 = aSource.DATE4
            aTarget.Date5 = aSource.DATE5
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.IsIntervention = aSource.IS_INTERVENTION
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScIc, aTarget As bli.Model.InfoCardFullDTO) As bli.Model.InfoCardFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoCardFullDTO()
            aTarget.ID = aSource.IC
            aTarget.InfoProfileVersion = aSource.IP_VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.IsManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.InfoCardClass = aSource.IC_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AccessRight = aSource.AR
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScIcAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScIi, aTarget As bli.Model.InfoFieldDTO) As bli.Model.InfoFieldDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldDTO()
            aTarget.InfoCard = aSource.IC
            aTarget.ID = aSource.II
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScIi, aTarget As bli.Model.InfoFieldFullDTO) As bli.Model.InfoFieldFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldFullDTO()
            aTarget.InfoCard = aSource.IC
            aTarget.ID = aSource.II
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScLo, aTarget As bli.Model.LocationTypeDTO) As bli.Model.LocationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationTypeDTO()
            aTarget.ID = aSource.LO
            aTarget.Sequence = aSource.SEQUENCE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScMe, aTarget As bli.Model.MethodFullDTO) As bli.Model.MethodFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MethodFullDTO()
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.MethodNode = aSource.MENODE
            aTarget.ID = aSource.ME
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.Equipment = aSource.EQ
            aTarget.EquipmentVersion = aSource.EQ_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.ConfirmComplete = aSource.CONFIRM_COMPLETE
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.ManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.AllowAdd = aSource.ALLOW_ADD
            aTarget.Calibration = aSource.CALIBRATION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AssignDate = aSource.ASSIGN_DATE
            aTarget.AssignedBy = aSource.ASSIGNED_BY
            aTarget.Executor = aSource.EXECUTOR
            aTarget.PlannedExecutor = aSource.PLANNED_EXECUTOR
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScMe, aTarget As bli.Model.MethodHeaderDTO) As bli.Model.MethodHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MethodHeaderDTO()
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.MethodNode = aSource.MENODE
            aTarget.ID = aSource.ME
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.Equipment = aSource.EQ
            aTarget.EquipmentVersion = aSource.EQ_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.ConfirmComplete = aSource.CONFIRM_COMPLETE
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.ManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.AllowAdd = aSource.ALLOW_ADD
            aTarget.Calibration = aSource.CALIBRATION
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AssignDate = aSource.ASSIGN_DATE
            aTarget.AssignedBy = aSource.ASSIGNED_BY
            aTarget.Executor = aSource.EXECUTOR
            aTarget.PlannedExecutor = aSource.PLANNED_EXECUTOR
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScMeAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScMeCell, aTarget As bli.Model.MethodCellHeaderDTO) As bli.Model.MethodCellHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MethodCellHeaderDTO()
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.Method = aSource.ME
            aTarget.MethodNode = aSource.MENODE
            aTarget.ColumnGroup = aSource.COL_GROUP
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.CellId = aSource.CELL
            aTarget.CellNode = aSource.CELLNODE
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.Value_R = aSource.VALUE_R
            aTarget.CellType = aSource.CELL_TP
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.Align = aSource.ALIGN
            aTarget.WinSizeX = aSource.WINSIZE_X
            aTarget.WinSizeY = aSource.WINSIZE_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.Unit = aSource.UNIT
            aTarget.Format = aSource.FORMAT
            aTarget.Equipment = aSource.EQ
            aTarget.EquipmentVersion = aSource.EQ_VERSION
            aTarget.CalculationType = aSource.CALC_TP
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.MaxX = aSource.MAX_X
            aTarget.MaxY = aSource.MAX_Y
            aTarget.MultiSelected = aSource.MULTI_SELECT
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.LayoutId = aSource.LY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScPa, aTarget As bli.Model.ParameterFullDTO) As bli.Model.ParameterFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterFullDTO()
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.ConfirmUid = aSource.CONFIRM_UID
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.Executor = aSource.EXECUTOR
            aTarget.PlannedExecutor = aSource.PLANNED_EXECUTOR
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.ValidSpecsA = aSource.VALID_SPECSA
            aTarget.ValidSpecsB = aSource.VALID_SPECSB
            aTarget.ValidSpecsC = aSource.VALID_SPECSC
            aTarget.ValidLimitsA = aSource.VALID_LIMITSA
            aTarget.ValidLimitsB = aSource.VALID_LIMITSB
            aTarget.ValidLimitsC = aSource.VALID_LIMITSC
            aTarget.ValidTargetA = aSource.VALID_TARGETA
            aTarget.ValidTargetB = aSource.VALID_TARGETB
            aTarget.ValidTargetC = aSource.VALID_TARGETC
            aTarget.Unit = aSource.UNIT
            aTarget.AllowAnyMethod = aSource.ALLOW_ANY_ME
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.ManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.AssignDate = aSource.ASSIGN_DATE
            aTarget.AssignedBy = aSource.ASSIGNED_BY
            aTarget.Format = aSource.FORMAT
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.CalculationMethod = aSource.CALC_METHOD
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AlarmOrder = aSource.ALARM_ORDER
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScPa, aTarget As bli.Model.ParameterHeaderDTO) As bli.Model.ParameterHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterHeaderDTO()
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.ConfirmUid = aSource.CONFIRM_UID
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.Executor = aSource.EXECUTOR
            aTarget.PlannedExecutor = aSource.PLANNED_EXECUTOR
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.ValidSpecsA = aSource.VALID_SPECSA
            aTarget.ValidSpecsB = aSource.VALID_SPECSB
            aTarget.ValidSpecsC = aSource.VALID_SPECSC
            aTarget.ValidLimitsA = aSource.VALID_LIMITSA
            aTarget.ValidLimitsB = aSource.VALID_LIMITSB
            aTarget.ValidLimitsC = aSource.VALID_LIMITSC
            aTarget.ValidTargetA = aSource.VALID_TARGETA
            aTarget.ValidTargetB = aSource.VALID_TARGETB
            aTarget.ValidTargetC = aSource.VALID_TARGETC
            aTarget.Unit = aSource.UNIT
            aTarget.AllowAnyMethod = aSource.ALLOW_ANY_ME
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.ManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.AssignDate = aSource.ASSIGN_DATE
            aTarget.AssignedBy = aSource.ASSIGNED_BY
            aTarget.Format = aSource.FORMAT
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.CalculationMethod = aSource.CALC_METHOD
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AlarmOrder = aSource.ALARM_ORDER
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScPaAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScPaSpa, aTarget As bli.Model.SpecSetDTO) As bli.Model.SpecSetDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SpecSetDTO()
            aTarget.Sample = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.LowLimit = aSource.LOW_LIMIT
            aTarget.HighLimit = aSource.HIGH_LIMIT
            aTarget.LowSpec = aSource.LOW_SPEC
            aTarget.HighSpec = aSource.HIGH_SPEC
            aTarget.LowDeviation = aSource.LOW_DEV
            aTarget.HighDeviation = aSource.HIGH_DEV
            aTarget.Target = aSource.TARGET
            aTarget.RelativeLowDeviation = aSource.REL_LOW_DEV
            aTarget.RelativeHighDeviation = aSource.REL_HIGH_DEV
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScPaSpb, aTarget As bli.Model.SpecSetDTO) As bli.Model.SpecSetDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SpecSetDTO()
            aTarget.Sample = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.LowLimit = aSource.LOW_LIMIT
            aTarget.HighLimit = aSource.HIGH_LIMIT
            aTarget.LowSpec = aSource.LOW_SPEC
            aTarget.HighSpec = aSource.HIGH_SPEC
            aTarget.LowDeviation = aSource.LOW_DEV
            aTarget.HighDeviation = aSource.HIGH_DEV
            aTarget.Target = aSource.TARGET
            aTarget.RelativeLowDeviation = aSource.REL_LOW_DEV
            aTarget.RelativeHighDeviation = aSource.REL_HIGH_DEV
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScPaSpc, aTarget As bli.Model.SpecSetDTO) As bli.Model.SpecSetDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SpecSetDTO()
            aTarget.Sample = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.Parameter = aSource.PA
            aTarget.ParameterNode = aSource.PANODE
            aTarget.LowLimit = aSource.LOW_LIMIT
            aTarget.HighLimit = aSource.HIGH_LIMIT
            aTarget.LowSpec = aSource.LOW_SPEC
            aTarget.HighSpec = aSource.HIGH_SPEC
            aTarget.LowDeviation = aSource.LOW_DEV
            aTarget.HighDeviation = aSource.HIGH_DEV
            aTarget.Target = aSource.TARGET
            aTarget.RelativeLowDeviation = aSource.REL_LOW_DEV
            aTarget.RelativeHighDeviation = aSource.REL_HIGH_DEV
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScPg, aTarget As bli.Model.ParameterGroupFullDTO) As bli.Model.ParameterGroupFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterGroupFullDTO()
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.ParameterProfileVersion = aSource.PP_VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.Unit = aSource.UNIT
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.Executor = aSource.EXECUTOR
            aTarget.PlannedExecutor = aSource.PLANNED_EXECUTOR
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.AssignDate = aSource.ASSIGN_DATE
            aTarget.AssignedBy = aSource.ASSIGNED_BY
            aTarget.ManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.Format = aSource.FORMAT
            aTarget.ConfirmAssign = aSource.CONFIRM_ASSIGN
            aTarget.NeverCreateMethods = aSource.NEVER_CREATE_METHODS
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnits = aSource.DELAY_UNIT
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.ParameterGroupClass = aSource.PG_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.CONTEXT = aSource.CONTEXT.GetValueOrDefault()
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScPg, aTarget As bli.Model.ParameterGroupHeaderDTO) As bli.Model.ParameterGroupHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ParameterGroupHeaderDTO()
            aTarget.SampleId = aSource.SC
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            aTarget.ParameterProfileVersion = aSource.PP_VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ValueF = aSource.VALUE_F
            aTarget.ValueS = aSource.VALUE_S
            aTarget.Unit = aSource.UNIT
            aTarget.ExecutionStartDate = aSource.EXEC_START_DATE
            aTarget.ExecutionEndDate = aSource.EXEC_END_DATE
            aTarget.Executor = aSource.EXECUTOR
            aTarget.PlannedExecutor = aSource.PLANNED_EXECUTOR
            aTarget.ManuallyEntered = aSource.MANUALLY_ENTERED
            aTarget.AssignDate = aSource.ASSIGN_DATE
            aTarget.AssignedBy = aSource.ASSIGNED_BY
            aTarget.ManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.Format = aSource.FORMAT
            aTarget.ConfirmAssign = aSource.CONFIRM_ASSIGN
            aTarget.NeverCreateMethods = aSource.NEVER_CREATE_METHODS
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnits = aSource.DELAY_UNIT
            aTarget.Reanalysis = aSource.REANALYSIS
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.ParameterGroupClass = aSource.PG_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.CONTEXT = aSource.CONTEXT.GetValueOrDefault()
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScPgAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            aTarget.ParameterGroup = aSource.PG
            aTarget.ParameterGroupNode = aSource.PGNODE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSch, aTarget As bli.Model.SchedulerFullDTO) As bli.Model.SchedulerFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SchedulerFullDTO()
            aTarget.ID = aSource.SCH
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.SchedulerGroup = aSource.SCH_GROUP
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSch, aTarget As bli.Model.SchedulerHeaderDTO) As bli.Model.SchedulerHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SchedulerHeaderDTO()
            aTarget.ID = aSource.SCH
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreationDate = aSource.CREATION_DATE
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.SchedulerGroup = aSource.SCH_GROUP
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSchAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSchEvIi, aTarget As bli.Model.InfoFieldDTO) As bli.Model.InfoFieldDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldDTO()
            aTarget.InfoCard = aSource.IC
            aTarget.ID = aSource.II
            aTarget.PositionX = aSource.POS_X.GetValueOrDefault()
            aTarget.PositionY = aSource.POS_Y.GetValueOrDefault()
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScht, aTarget As bli.Model.SchedulerTemplateFullDTO) As bli.Model.SchedulerTemplateFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SchedulerTemplateFullDTO()
            aTarget.ID = aSource.SCHT
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.SchedulerLifeCycleID = aSource.SCH_LC
            aTarget.SchedulerLifeCycleVersion = aSource.SCH_LC_VERSION
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSchtEt, aTarget As bli.SchedulerTemplateEventTemplateFullDTO) As bli.SchedulerTemplateEventTemplateFullDTO
            If aTarget Is Nothing Then aTarget = New bli.SchedulerTemplateEventTemplateFullDTO()
            aTarget.SCHT = aSource.SCHT
            aTarget.Version = aSource.VERSION
            aTarget.ET = aSource.ET
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSpAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSpIcAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSs, aTarget As bli.Model.LifeCycleStatusDTO) As bli.Model.LifeCycleStatusDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LifeCycleStatusDTO()
            aTarget.Approved = aSource.APPROVED
            aTarget.Rejected = aSource.REJECTED
            aTarget.Historic = aSource.HISTORIC
            aTarget.ID = aSource.SS
            aTarget.Name = aSource.NAME
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.Color = aSource.COLOR
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.StatusClass = aSource.SS_CLASS
            aTarget.SsStyle1 = aSource.SS_STYLE1
            aTarget.SsStyle2 = aSource.SS_STYLE2
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSs, aTarget As bli.Model.StatusDTO) As bli.Model.StatusDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.StatusDTO()
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.Approved = aSource.APPROVED
            aTarget.Rejected = aSource.REJECTED
            aTarget.Historic = aSource.HISTORIC
            aTarget.ID = aSource.SS
            aTarget.Name = aSource.NAME
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.Color = aSource.COLOR
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.StatusClass = aSource.SS_CLASS
            aTarget.SsStyle1 = aSource.SS_STYLE1
            aTarget.SsStyle2 = aSource.SS_STYLE2
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSt, aTarget As bli.Model.SampleTypeFullDTO) As bli.Model.SampleTypeFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SampleTypeFullDTO()
            aTarget.ID = aSource.ST
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.ConfirmUserId = aSource.CONFIRM_USERID
            aTarget.ShelfLifeValue = aSource.SHELF_LIFE_VAL
            aTarget.ShelfLifeUnit = aSource.SHELF_LIFE_UNIT
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.Priority = aSource.PRIORITY
            aTarget.LabelFormat = aSource.LABEL_FORMAT
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.AllowAnyParameterProfile = aSource.ALLOW_ANY_PP
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.SampleLifeCycleID = aSource.SC_LC
            aTarget.SampleLifeCycleVersion = aSource.SC_LC_VERSION
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.InheritGroupKey = aSource.INHERIT_GK
            aTarget.SampleTypeClass = aSource.ST_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSt, aTarget As bli.Model.SampleTypeHeaderDTO) As bli.Model.SampleTypeHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SampleTypeHeaderDTO()
            aTarget.ID = aSource.ST
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.IsTemplate = aSource.IS_TEMPLATE
            aTarget.ConfirmUserId = aSource.CONFIRM_USERID
            aTarget.ShelfLifeValue = aSource.SHELF_LIFE_VAL
            aTarget.ShelfLifeUnit = aSource.SHELF_LIFE_UNIT
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.Priority = aSource.PRIORITY
            aTarget.LabelFormat = aSource.LABEL_FORMAT
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.AllowAnyParameterProfile = aSource.ALLOW_ANY_PP
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.SampleLifeCycleID = aSource.SC_LC
            aTarget.SampleLifeCycleVersion = aSource.SC_LC_VERSION
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.InheritGroupKey = aSource.INHERIT_GK
            aTarget.SampleTypeClass = aSource.ST_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvStIp, aTarget As bli.Model.SampleTypeInfoProfileFullDTO) As bli.Model.SampleTypeInfoProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SampleTypeInfoProfileFullDTO()
            aTarget.ST = aSource.ST
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvStIp, aTarget As bli.Model.SampleTypeInfoProfileHeaderDTO) As bli.Model.SampleTypeInfoProfileHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SampleTypeInfoProfileHeaderDTO()
            aTarget.ST = aSource.ST
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvStLo, aTarget As bli.Model.LocationTypeDTO) As bli.Model.LocationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationTypeDTO()
            aTarget.ID = aSource.LO
            aTarget.Sequence = aSource.SEQUENCE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvStPp, aTarget As bli.Model.SampleTypeParameterProfileFullDTO) As bli.Model.SampleTypeParameterProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SampleTypeParameterProfileFullDTO()
            aTarget.ST = aSource.ST
            aTarget.Version = aSource.VERSION
            aTarget.PP = aSource.PP
            aTarget.PP_Version = aSource.PP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvStPp, aTarget As bli.Model.SampleTypeParameterProfileHeaderDTO) As bli.Model.SampleTypeParameterProfileHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.SampleTypeParameterProfileHeaderDTO()
            aTarget.ST = aSource.ST
            aTarget.Version = aSource.VERSION
            aTarget.PP = aSource.PP
            aTarget.PP_Version = aSource.PP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvStSt, aTarget As bli.SampleTypeSampleTypeFullDTO) As bli.SampleTypeSampleTypeFullDTO
            If aTarget Is Nothing Then aTarget = New bli.SampleTypeSampleTypeFullDTO()
            aTarget.ST = aSource.ST
            aTarget.Version = aSource.VERSION
            aTarget.ST_Child = aSource.ST_CHILD
            aTarget.ST_Child_Version = aSource.ST_CHILD_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.Delay = aSource.DELAY
            aTarget.DelayUnit = aSource.DELAY_UNIT
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvStyleDef, aTarget As bli.Model.StyleDto) As bli.Model.StyleDto
            If aTarget Is Nothing Then aTarget = New bli.Model.StyleDto()
            aTarget.PropertyName = aSource.PROP_NAME
            aTarget.PropertyValue = aSource.PROP_VALUE
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvStype, aTarget As bli.Belmebex.Model.SpecificationTypeDTO) As bli.Belmebex.Model.SpecificationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.SpecificationTypeDTO()
            aTarget.ID = aSource.STYPE
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.RelevantToRegulatoryRollUp = aSource.RELEVANT_TO_REG_ROLLUP
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvStype, aTarget As bli.Belmebex.Model.SpecificationTypeFullDTO) As bli.Belmebex.Model.SpecificationTypeFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.SpecificationTypeFullDTO()
            aTarget.ID = aSource.STYPE
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.RelevantToRegulatoryRollUp = aSource.RELEVANT_TO_REG_ROLLUP
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSyn, aTarget As bli.Belmebex.Model.SynonymFullDTO) As bli.Belmebex.Model.SynonymFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.SynonymFullDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvTk, aTarget As bli.Model.TaskDefinitionFullDTO) As bli.Model.TaskDefinitionFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.TaskDefinitionFullDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.ID = aSource.TK
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.UserId = aSource.US
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvTk, aTarget As bli.Model.TaskDefinitionHeaderDTO) As bli.Model.TaskDefinitionHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.TaskDefinitionHeaderDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.ID = aSource.TK
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.UserId = aSource.US
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvUnit, aTarget As bli.Belmebex.Model.UnitDTO) As bli.Belmebex.Model.UnitDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.UnitDTO()
            aTarget.Unit = aSource.UNIT
            aTarget.UnitType = aSource.UNIT_TP
            aTarget.ConversionFactor = aSource.CONV_FACTOR
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvUp, aTarget As bli.Model.UserProfileFullDTO) As bli.Model.UserProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.UserProfileFullDTO()
            aTarget.ID = aSource.UP
            aTarget.Version = aSource.VERSION
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.DefineMenu = aSource.DEFINE_MENU
            aTarget.Language = aSource.LANGUAGE
            aTarget.LastComment = aSource.LAST_COMMENT
            aTarget.UserProfileClass = aSource.UP_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvUsCm, aTarget As bli.Model.CompetenceFullDTO) As bli.Model.CompetenceFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.CompetenceFullDTO()
            aTarget.ID = aSource.CM
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvUsCm, aTarget As bli.Model.CompetenceHeaderDTO) As bli.Model.CompetenceHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.CompetenceHeaderDTO()
            aTarget.ID = aSource.CM
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWellType, aTarget As bli.Model.WellTypeDTO) As bli.Model.WellTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.WellTypeDTO()
            aTarget.Description = aSource.DESCRIPTION
            aTarget.Style = aSource.STYLE
            aTarget.AssignmentObjectType = aSource.ASSIGNMENT_OBJ_TP
            aTarget.LogHistory = aSource.LOG_HS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWfAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWfIcAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWfTp, aTarget As bli.Model.WorkflowTemplateFullDTO) As bli.Model.WorkflowTemplateFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.WorkflowTemplateFullDTO()
            aTarget.ID = aSource.WF_TP
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWfTpIp, aTarget As bli.WorkflowTemplateInfoProfileFullDTO) As bli.WorkflowTemplateInfoProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.WorkflowTemplateInfoProfileFullDTO()
            aTarget.WF_TP = aSource.WF_TP
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.StepStatus = aSource.STEP_SS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWfTpIp, aTarget As bli.WorkflowTemplateInfoProfileHeaderDTO) As bli.WorkflowTemplateInfoProfileHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.WorkflowTemplateInfoProfileHeaderDTO()
            aTarget.WF_TP = aSource.WF_TP
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            aTarget.StepStatus = aSource.STEP_SS
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWp, aTarget As bli.Model.WorkspaceHeaderDTO) As bli.Model.WorkspaceHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.WorkspaceHeaderDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            aTarget.CreatedBy = aSource.CREATED_BY
            aTarget.ID = aSource.WP
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.Status = aSource.SS
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWsAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWsIc, aTarget As bli.Model.InfoCardFullDTO) As bli.Model.InfoCardFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoCardFullDTO()
            aTarget.ID = aSource.IC
            aTarget.InfoProfileVersion = aSource.IP_VERSION
            aTarget.Description = aSource.DESCRIPTION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.IsManuallyAdded = aSource.MANUALLY_ADDED
            aTarget.InfoCardClass = aSource.IC_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.AccessRight = aSource.AR
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.Active = aSource.ACTIVE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWsIcAu, aTarget As bli.Model.AttributeDTO) As bli.Model.AttributeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.AttributeDTO()
            aTarget.ID = aSource.AU
            aTarget.ObjectVersion = aSource.AU_VERSION
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWsIi, aTarget As bli.Model.InfoFieldDTO) As bli.Model.InfoFieldDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldDTO()
            aTarget.InfoCard = aSource.IC
            aTarget.ID = aSource.II
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWsIi, aTarget As bli.Model.InfoFieldFullDTO) As bli.Model.InfoFieldFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.InfoFieldFullDTO()
            aTarget.InfoCard = aSource.IC
            aTarget.ID = aSource.II
            aTarget.PositionX = aSource.POS_X
            aTarget.PositionY = aSource.POS_Y
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsMandatory = aSource.MANDATORY
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifeCycle = aSource.LC
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.CommentRequired = aSource.COMMENT_REQUIRED
            aTarget.CalculationFormula = aSource.CALC_FORMULA
            aTarget.Identifier = aSource.IDENTIFIER
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Active = aSource.ACTIVE
            aTarget.Status = aSource.SS
            aTarget.RadioButtonGroup = aSource.RADIO_BUTTON_GROUP
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWt, aTarget As bli.Model.WorksheetTypeFullDTO) As bli.Model.WorksheetTypeFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.WorksheetTypeFullDTO()
            aTarget.ID = aSource.WT
            aTarget.ObjectVersion = aSource.VERSION
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.EffectiveFrom = aSource.EFFECTIVE_FROM
            aTarget.EffectiveTill = aSource.EFFECTIVE_TILL
            aTarget.Description = aSource.DESCRIPTION
            aTarget.DescriptionDocument = aSource.DESCR_DOC
            aTarget.DescriptionDocumentVersion = aSource.DESCR_DOC_VERSION
            aTarget.MinRows = aSource.MIN_ROWS
            aTarget.MaxRows = aSource.MAX_ROWS
            aTarget.WorksheetLifeCycle = aSource.WS_LC
            aTarget.WorksheetLifeCycleVersion = aSource.WS_LC_VERSION
            aTarget.InheritAttribute = aSource.INHERIT_AU
            aTarget.WorksheetTypeClass = aSource.WT_CLASS
            aTarget.LogHistory = aSource.LOG_HS
            aTarget.LifecycleVersion = aSource.LC_VERSION
            aTarget.AllowAnyInfoProfile = aSource.ALLOW_ANY_IP
            aTarget.WorksheetLayout = aSource.WS_LY
            aTarget.LifeCycle = aSource.LC
            aTarget.Active = aSource.ACTIVE
            aTarget.AllowModify = aSource.ALLOW_MODIFY
            aTarget.Status = aSource.SS
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AccessRight = aSource.AR
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWtIp, aTarget As bli.WorksheetTypeInfoProfileFullDTO) As bli.WorksheetTypeInfoProfileFullDTO
            If aTarget Is Nothing Then aTarget = New bli.WorksheetTypeInfoProfileFullDTO()
            aTarget.WT = aSource.WT
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWtIp, aTarget As bli.WorksheetTypeInfoProfileHeaderDTO) As bli.WorksheetTypeInfoProfileHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.WorksheetTypeInfoProfileHeaderDTO()
            aTarget.WT = aSource.WT
            aTarget.Version = aSource.VERSION
            aTarget.IP = aSource.IP
            aTarget.IP_Version = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            aTarget.Position = aSource.POSITION
            aTarget.IsProtected = aSource.IS_PROTECTED
            aTarget.IsHidden = aSource.HIDDEN
            aTarget.FrequencyType = aSource.FREQ_TP
            aTarget.FrequencyValue = aSource.FREQ_VAL
            aTarget.FrequencyUnit = aSource.FREQ_UNIT
            aTarget.InvertFrequency = aSource.INVERT_FREQ
            aTarget.LastScheduled = aSource.LAST_SCHED
            aTarget.LastCount = aSource.LAST_CNT
            aTarget.LastValue = aSource.LAST_VAL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvWtRows, aTarget As bli.Model.WorksheetTypeRowFullDTO) As bli.Model.WorksheetTypeRowFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.WorksheetTypeRowFullDTO()
            aTarget.WT = aSource.WT
            aTarget.Version = aSource.VERSION
            aTarget.RowNr = aSource.ROWNR
            aTarget.ST = aSource.ST
            aTarget.ST_Version = aSource.ST_VERSION
            aTarget.SC = aSource.SC
            aTarget.SC_Create = aSource.SC_CREATE
            aTarget.Fixed_Position = aSource.FIXED_POSITION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.SampleHeaderDTO, aTarget As efm.RndvSc) As efm.RndvSc
            If aTarget Is Nothing Then aTarget = New efm.RndvSc()
            aTarget.DESCRIPTION = aSource.Description
            aTarget.SC = aSource.ID.GetValueOrDefault()
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.SHELF_LIFE_VAL = aSource.ShelfLifeValue.GetValueOrDefault()
            aTarget.SHELF_LIFE_UNIT = aSource.ShelfLifeUnit
            aTarget.SAMPLING_DATE = aSource.SamplingDate
            aTarget.CREATION_DATE = aSource.CreationDate
            aTarget.CREATED_BY = aSource.CreatedBy
            aTarget.IS_INTERVENTION = aSource.IsIntervention
            aTarget.EXEC_START_DATE = aSource.ExecutionStartDate
            aTarget.EXEC_END_DATE = aSource.ExecutionEndDate
            aTarget.PRIORITY = aSource.Priority
            aTarget.LABEL_FORMAT = aSource.LabelFormat
            aTarget.DESCR_DOC = aSource.DescriptionDocument
            aTarget.DESCR_DOC_VERSION = aSource.DescriptionDocumentVersion
            aTarget.DATE1 = aSource.Date1
            aTarget.DATE2 = aSource.Date2
            aTarget.DATE3 = aSource.Date3
            aTarget.DATE4 = aSource.Date4
            aTarget.DATE5 = aSource.Date5
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.SC_CLASS = aSource.SampleClass
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ALLOW_ANY_PP = aSource.AllowAnyParameterProfile
            aTarget.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.AR = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.SampleTypeFullDTO, aTarget As efm.RndvSt) As efm.RndvSt
            If aTarget Is Nothing Then aTarget = New efm.RndvSt()
            aTarget.ST = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.DESCRIPTION = aSource.Description
            aTarget.IS_TEMPLATE = aSource.IsTemplate
            aTarget.CONFIRM_USERID = aSource.ConfirmUserId
            aTarget.SHELF_LIFE_VAL = aSource.ShelfLifeValue
            aTarget.SHELF_LIFE_UNIT = aSource.ShelfLifeUnit
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.PRIORITY = aSource.Priority
            aTarget.LABEL_FORMAT = aSource.LabelFormat
            aTarget.DESCR_DOC = aSource.DescriptionDocument
            aTarget.DESCR_DOC_VERSION = aSource.DescriptionDocumentVersion
            aTarget.ALLOW_ANY_PP = aSource.AllowAnyParameterProfile
            aTarget.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            aTarget.SC_LC = aSource.SampleLifeCycleID
            aTarget.SC_LC_VERSION = aSource.SampleLifeCycleVersion
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.INHERIT_GK = aSource.InheritGroupKey
            aTarget.ST_CLASS = aSource.SampleTypeClass
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.LC = aSource.LifeCycle
            aTarget.SS = aSource.Status
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.AR = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.SampleTypeInfoProfileFullDTO, aTarget As efm.RndvStIp) As efm.RndvStIp
            If aTarget Is Nothing Then aTarget = New efm.RndvStIp()
            aTarget.ST = aSource.ST.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.IP = aSource.IP.GetValueOrDefault()
            aTarget.IP_VERSION = aSource.IP_Version
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.POSITION = aSource.Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.SampleTypeParameterProfileFullDTO, aTarget As efm.RndvStPp) As efm.RndvStPp
            If aTarget Is Nothing Then aTarget = New efm.RndvStPp()
            aTarget.ST = aSource.ST.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.PP = aSource.PP.GetValueOrDefault()
            aTarget.PP_VERSION = aSource.PP_Version
            aTarget.CONTEXT = aSource.CONTEXT
            aTarget.CONTEXT_KEY1 = aSource.CONTEXT_KEY1
            aTarget.CONTEXT_KEY2 = aSource.CONTEXT_KEY2
            aTarget.CONTEXT_KEY3 = aSource.CONTEXT_KEY3
            aTarget.CONTEXT_KEY4 = aSource.CONTEXT_KEY4
            aTarget.CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.POSITION = aSource.Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.SampleTypeSampleTypeFullDTO, aTarget As efm.RndvStSt) As efm.RndvStSt
            If aTarget Is Nothing Then aTarget = New efm.RndvStSt()
            aTarget.ST = aSource.ST.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.ST_CHILD = aSource.ST_Child.GetValueOrDefault()
            aTarget.ST_CHILD_VERSION = aSource.ST_Child_Version
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.DELAY = aSource.Delay
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.DELAY_UNIT = aSource.DelayUnit
            aTarget.POSITION = aSource.Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.SchedulerHeaderDTO, aTarget As efm.RndvSch) As efm.RndvSch
            If aTarget Is Nothing Then aTarget = New efm.RndvSch()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.SCH = aSource.ID.GetValueOrDefault()
            aTarget.CREATION_DATE = aSource.CreationDate
            aTarget.CREATED_BY = aSource.CreatedBy
            aTarget.SCH_GROUP = aSource.SchedulerGroup
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.AR = aSource.AccessRight
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.SchedulerTemplateEventTemplateFullDTO, aTarget As efm.RndvSchtEt) As efm.RndvSchtEt
            If aTarget Is Nothing Then aTarget = New efm.RndvSchtEt()
            aTarget.SCHT = aSource.SCHT.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.ET = aSource.ET.GetValueOrDefault()
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.SchedulerTemplateFullDTO, aTarget As efm.RndvScht) As efm.RndvScht
            If aTarget Is Nothing Then aTarget = New efm.RndvScht()
            aTarget.SCHT = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.AR = aSource.AccessRight
            aTarget.SCH_LC = aSource.SchedulerLifeCycleID
            aTarget.SCH_LC_VERSION = aSource.SchedulerLifeCycleVersion
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.SpecSetDTO, aTarget As efm.RndvScPaSpa) As efm.RndvScPaSpa
            If aTarget Is Nothing Then aTarget = New efm.RndvScPaSpa()
            aTarget.SC = aSource.Sample.GetValueOrDefault()
            aTarget.PG = aSource.ParameterGroup.GetValueOrDefault()
            aTarget.PGNODE = aSource.ParameterGroupNode.GetValueOrDefault()
            aTarget.PA = aSource.Parameter.GetValueOrDefault()
            aTarget.PANODE = aSource.ParameterNode.GetValueOrDefault()
            aTarget.LOW_LIMIT = aSource.LowLimit
            aTarget.HIGH_LIMIT = aSource.HighLimit
            aTarget.LOW_SPEC = aSource.LowSpec
            aTarget.HIGH_SPEC = aSource.HighSpec
            aTarget.LOW_DEV = aSource.LowDeviation
            aTarget.REL_LOW_DEV = aSource.RelativeLowDeviation
            aTarget.TARGET = aSource.Target
            aTarget.HIGH_DEV = aSource.HighDeviation
            aTarget.REL_HIGH_DEV = aSource.RelativeHighDeviation
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.SpecSetDTO, aTarget As efm.RndvScPaSpb) As efm.RndvScPaSpb
            If aTarget Is Nothing Then aTarget = New efm.RndvScPaSpb()
            aTarget.SC = aSource.Sample.GetValueOrDefault()
            aTarget.PG = aSource.ParameterGroup.GetValueOrDefault()
            aTarget.PGNODE = aSource.ParameterGroupNode.GetValueOrDefault()
            aTarget.PA = aSource.Parameter.GetValueOrDefault()
            aTarget.PANODE = aSource.ParameterNode.GetValueOrDefault()
            aTarget.LOW_LIMIT = aSource.LowLimit
            aTarget.HIGH_LIMIT = aSource.HighLimit
            aTarget.LOW_SPEC = aSource.LowSpec
            aTarget.HIGH_SPEC = aSource.HighSpec
            aTarget.LOW_DEV = aSource.LowDeviation
            aTarget.REL_LOW_DEV = aSource.RelativeLowDeviation
            aTarget.TARGET = aSource.Target
            aTarget.HIGH_DEV = aSource.HighDeviation
            aTarget.REL_HIGH_DEV = aSource.RelativeHighDeviation
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.SpecSetDTO, aTarget As efm.RndvScPaSpc) As efm.RndvScPaSpc
            If aTarget Is Nothing Then aTarget = New efm.RndvScPaSpc()
            aTarget.SC = aSource.Sample.GetValueOrDefault()
            aTarget.PG = aSource.ParameterGroup.GetValueOrDefault()
            aTarget.PGNODE = aSource.ParameterGroupNode.GetValueOrDefault()
            aTarget.PA = aSource.Parameter.GetValueOrDefault()
            aTarget.PANODE = aSource.ParameterNode.GetValueOrDefault()
            aTarget.LOW_LIMIT = aSource.LowLimit
            aTarget.HIGH_LIMIT = aSource.HighLimit
            aTarget.LOW_SPEC = aSource.LowSpec
            aTarget.HIGH_SPEC = aSource.HighSpec
            aTarget.LOW_DEV = aSource.LowDeviation
            aTarget.REL_LOW_DEV = aSource.RelativeLowDeviation
            aTarget.TARGET = aSource.Target
            aTarget.HIGH_DEV = aSource.HighDeviation
            aTarget.REL_HIGH_DEV = aSource.RelativeHighDeviation
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Belmebex.Model.SpecificationTypeDTO, aTarget As efm.RndvStype) As efm.RndvStype
            If aTarget Is Nothing Then aTarget = New efm.RndvStype()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.STYPE = aSource.ID.GetValueOrDefault()
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.RELEVANT_TO_REG_ROLLUP = aSource.RelevantToRegulatoryRollUp
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LOG_HS = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.StatusDTO, aTarget As efm.RndvSs) As efm.RndvSs
            If aTarget Is Nothing Then aTarget = New efm.RndvSs()
            aTarget.NAME = aSource.Name
            aTarget.DESCRIPTION = aSource.Description
            aTarget.SS = aSource.ID.GetValueOrDefault()
            aTarget.COLOR = aSource.Color
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.SS_CLASS = aSource.StatusClass
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.SS_STYLE1 = aSource.SsStyle1
            aTarget.SS_STYLE2 = aSource.SsStyle2
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.APPROVED = aSource.Approved
            aTarget.REJECTED = aSource.Rejected
            aTarget.HISTORIC = aSource.Historic
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.StatusTransitionDTO, aTarget As efm.RndvLcTr) As efm.RndvLcTr
            If aTarget Is Nothing Then aTarget = New efm.RndvLcTr()
            aTarget.LC = aSource.LifeCycleID.GetValueOrDefault()
            aTarget.SS_FROM = aSource.StatusFrom.GetValueOrDefault()
            aTarget.SS_TO = aSource.StatusTo.GetValueOrDefault()
            aTarget.TR_NO = aSource.TransitionNumber
            aTarget.CONDITION = aSource.Condition
            aTarget.SIGNOFF_REQUIRED = aSource.SignOffRequired
            aTarget.SIGN_REQUIRED = aSource.SignRequired
            aTarget.NOTIF_REQUIRED = aSource.NotifRequired
            aTarget.TR_ONLYMANUAL = aSource.TransitionOnlyManual
            aTarget.COMMENT_REQUIRED = aSource.CommentRequired
            aTarget.LC_DESC = aSource.LifeCycleDescription
            aTarget.STOP_FURTHER_EVAL = aSource.StopFurtherEval
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Belmebex.Model.SynonymFullDTO, aTarget As efm.RndvSyn) As efm.RndvSyn
            If aTarget Is Nothing Then aTarget = New efm.RndvSyn()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LOG_HS = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.TaskDefinitionFullDTO, aTarget As efm.RndvTk) As efm.RndvTk
            If aTarget Is Nothing Then aTarget = New efm.RndvTk()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.TK = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.US = aSource.UserId
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.TaskDefinitionFullDTO, aTarget As bli.Model.TaskDefinitionFullDTO) As bli.Model.TaskDefinitionFullDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.TaskDefinitionFullDTO()
            aTarget.Expression = aSource.Expression
            aTarget.ShortDescription = aSource.ShortDescription
            aTarget.TaskType = aSource.TaskType
            aTarget.TaskTypeDescription = aSource.TaskTypeDescription
            aTarget.ID = aSource.ID
            aTarget.ObjectVersion = aSource.ObjectVersion
            aTarget.Description = aSource.Description
            aTarget.EffectiveFrom = aSource.EffectiveFrom
            aTarget.EffectiveTill = aSource.EffectiveTill
            aTarget.SqlValue = aSource.SqlValue
            aTarget.HasTaskOfTypeRqClass = aSource.HasTaskOfTypeRqClass
            aTarget.Active = aSource.Active
            aTarget.AllowModify = aSource.AllowModify
            aTarget.OverridenIsEnabled = aSource.OverridenIsEnabled
            aTarget.LifecycleVersion = aSource.LifecycleVersion
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.LifeCycleDescription = aSource.LifeCycleDescription
            aTarget.Status = aSource.Status
            aTarget.StatusDescription = aSource.StatusDescription
            aTarget.StatusStyle1 = aSource.StatusStyle1
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LogHistory = aSource.LogHistory
            aTarget.UserId = aSource.UserId
            aTarget.IsPersonalTask = aSource.IsPersonalTask
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.TaskFilterDTO, aTarget As bli.Model.TaskFilterDTO) As bli.Model.TaskFilterDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.TaskFilterDTO()
            aTarget.TaskId = aSource.TaskId
            aTarget.ColumnID = aSource.ColumnID
            aTarget.ColumnType = aSource.ColumnType
            aTarget.Sequence = aSource.Sequence
            aTarget.Operator = aSource.Operator
            aTarget.Logic = aSource.Logic
            aTarget.Value = aSource.Value
            aTarget.Field = aSource.Field
            aTarget.ValueType = aSource.ValueType
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.TaskKeyDTO, aTarget As efm.RndvTkDetails) As efm.RndvTkDetails
            If aTarget Is Nothing Then aTarget = New efm.RndvTkDetails()
            aTarget.DEF_VAL = aSource.DefaultValue
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.COL_ID = aSource.ColumnID
            aTarget.COL_TP = aSource.ColumnType
            aTarget.SEQ = aSource.Sequence
            aTarget.ORDER_NR = aSource.OrderNumber
            aTarget.OPERAT = aSource.Operator
            aTarget.VALUE_LIST_TP = aSource.ValueListType
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.TaskPreferenceDTO, aTarget As efm.RndvTkPref) As efm.RndvTkPref
            If aTarget Is Nothing Then aTarget = New efm.RndvTkPref()
            aTarget.SEQ = aSource.Sequence
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.TaskReportDTO, aTarget As efm.RndvTkRp) As efm.RndvTkRp
            If aTarget Is Nothing Then aTarget = New efm.RndvTkRp()
            aTarget.VERSION = aSource.Version
            aTarget.RP = aSource.ID
            aTarget.SEQ = aSource.Sequence
            aTarget.VISIBLE = aSource.Visible
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Belmebex.Model.UnitDTO, aTarget As efm.RndvUnit) As efm.RndvUnit
            If aTarget Is Nothing Then aTarget = New efm.RndvUnit()
            aTarget.UNIT = aSource.Unit
            aTarget.UNIT_TP = aSource.UnitType
            aTarget.CONV_FACTOR = aSource.ConversionFactor
            aTarget.LOG_HS = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.UserProfileHeaderDTO, aTarget As efm.RndvUp) As efm.RndvUp
            If aTarget Is Nothing Then aTarget = New efm.RndvUp()
            aTarget.UP = aSource.ID
            aTarget.VERSION = aSource.Version
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.DESCRIPTION = aSource.Description
            aTarget.DESCR_DOC = aSource.DescriptionDocument
            aTarget.DESCR_DOC_VERSION = aSource.DescriptionDocumentVersion
            aTarget.DEFINE_MENU = aSource.DefineMenu
            aTarget.LANGUAGE = aSource.Language
            aTarget.LAST_COMMENT = aSource.LastComment
            aTarget.UP_CLASS = aSource.UserProfileClass
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ValueListBaseDTO, aTarget As efm.RndvMtCellList) As efm.RndvMtCellList
            If aTarget Is Nothing Then aTarget = New efm.RndvMtCellList()
            aTarget.VALUE_S = aSource.Value_S
            aTarget.VALUE_F = aSource.Value_F
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.WellTypeDTO, aTarget As efm.RndvWellType) As efm.RndvWellType
            If aTarget Is Nothing Then aTarget = New efm.RndvWellType()
            aTarget.DESCRIPTION = aSource.Description
            aTarget.STYLE = aSource.Style
            aTarget.ASSIGNMENT_OBJ_TP = aSource.AssignmentObjectType
            aTarget.LOG_HS = aSource.LogHistory
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.WorkflowTemplateFullDTO, aTarget As efm.RndvWfTp) As efm.RndvWfTp
            If aTarget Is Nothing Then aTarget = New efm.RndvWfTp()
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.AR = aSource.AccessRight
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.WF_TP = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.WorkflowTemplateInfoProfileFullDTO, aTarget As efm.RndvWfTpIp) As efm.RndvWfTpIp
            If aTarget Is Nothing Then aTarget = New efm.RndvWfTpIp()
            aTarget.WF_TP = aSource.WF_TP.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.IP = aSource.IP.GetValueOrDefault()
            aTarget.IP_VERSION = aSource.IP_Version.GetValueOrDefault()
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.STEP_SS = aSource.StepStatus
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.WorksheetTypeFullDTO, aTarget As efm.RndvWt) As efm.RndvWt
            If aTarget Is Nothing Then aTarget = New efm.RndvWt()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.WT = aSource.ID.GetValueOrDefault()
            aTarget.ID = aSource.ID.GetValueOrDefault()
            aTarget.VERSION = aSource.ObjectVersion.GetValueOrDefault()
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.MIN_ROWS = aSource.MinRows
            aTarget.MAX_ROWS = aSource.MaxRows
            aTarget.DESCR_DOC = aSource.DescriptionDocument
            aTarget.DESCR_DOC_VERSION = aSource.DescriptionDocumentVersion
            aTarget.WS_LY = aSource.WorksheetLayout
            aTarget.WS_LC = aSource.WorksheetLifeCycle
            aTarget.WS_LC_VERSION = aSource.WorksheetLifeCycleVersion
            aTarget.INHERIT_AU = aSource.InheritAttribute
            aTarget.WT_CLASS = aSource.WorksheetTypeClass
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.ALLOW_ANY_IP = aSource.AllowAnyInfoProfile
            aTarget.AR = aSource.AccessRight
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.WorksheetTypeInfoProfileFullDTO, aTarget As efm.RndvWtIp) As efm.RndvWtIp
            If aTarget Is Nothing Then aTarget = New efm.RndvWtIp()
            aTarget.WT = aSource.WT.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.IP = aSource.IP.GetValueOrDefault()
            aTarget.IP_VERSION = aSource.IP_Version.GetValueOrDefault()
            aTarget.SEQ = aSource.Sequence.GetValueOrDefault()
            aTarget.IS_PROTECTED = aSource.IsProtected
            aTarget.HIDDEN = aSource.IsHidden
            aTarget.FREQ_TP = aSource.FrequencyType
            aTarget.FREQ_VAL = aSource.FrequencyValue
            aTarget.FREQ_UNIT = aSource.FrequencyUnit
            aTarget.INVERT_FREQ = aSource.InvertFrequency
            aTarget.LAST_SCHED = aSource.LastScheduled
            aTarget.LAST_CNT = aSource.LastCount
            aTarget.LAST_VAL = aSource.LastValue
            aTarget.POSITION = aSource.Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.WorksheetTypeRowFullDTO, aTarget As efm.RndvWtRows) As efm.RndvWtRows
            If aTarget Is Nothing Then aTarget = New efm.RndvWtRows()
            aTarget.WT = aSource.WT.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.ROWNR = aSource.RowNr.GetValueOrDefault()
            aTarget.ST = aSource.ST
            aTarget.ST_VERSION = aSource.ST_Version
            aTarget.SC = aSource.SC
            aTarget.SC_CREATE = aSource.SC_Create
            aTarget.FIXED_POSITION = aSource.Fixed_Position
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.WorkspaceFullDTO, aTarget As efm.RndvWp) As efm.RndvWp
            If aTarget Is Nothing Then aTarget = New efm.RndvWp()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.WP = aSource.ID.GetValueOrDefault()
            aTarget.CREATED_BY = aSource.CreatedBy
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.SS = aSource.Status
            aTarget.AR = aSource.AccessRight
            Return aTarget
        End Function
    End Class

End Namespace
