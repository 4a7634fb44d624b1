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

        Public Shared ReadOnly RndvChDpPa_FullDto As Expression(Of Func(Of efm.RndvChDpPa, bli.Model.ChartDataPointParameterDTO)) =
            Function(aEntity) New bli.Model.ChartDataPointParameterDTO With {
                .ParameterGroup = aEntity.PG,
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

        Public Shared ReadOnly RndvFlTp_Dto As Expression(Of Func(Of efm.RndvFlTp, bli.Model.FileTypeDTO)) =
            Function(aEntity) New bli.Model.FileTypeDTO With {
                .Description = aEntity.DESCRIPTION,
                .MaximumFileSize = aEntity.MAX_FILE_SIZE}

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
                .ParameterGroup = aEntity.PG}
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
                .ParameterGroup = aEntity.PG}
        Public Shared ReadOnly RndvEqInt_DtoCompiled As Func(Of efm.RndvEqInt, bli.InterventionDTO) = RndvEqInt_Dto.Compile()

        Public Shared ReadOnly RndvEqTp_Dto As Expression(Of Func(Of efm.RndvEqTp, bli.Model.EquipmentTypeFullDTO)) =
            Function(aEntity) New bli.Model.EquipmentTypeFullDTO With {
                .ShortDescription = aEntity.SHORT_DESC,
                .Description = aEntity.DESCRIPTION,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Public Shared ReadOnly RndvIeLy_Dto As Expression(Of Func(Of efm.RndvIeLy, bli.Model.InfoFieldLayoutDTO)) =
            Function(aEntity) New bli.Model.InfoFieldLayoutDTO With {
                .InfoField = aEntity.IE,
                .Layout = aEntity.LY,
                .LayoutVersion = aEntity.LY_VERSION}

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
                .Unit = aEntity.UNIT}

        Public Shared ReadOnly RndvWellType_Dto As Expression(Of Func(Of efm.RndvWellType, bli.Model.WellTypeDTO)) =
            Function(aEntity) New bli.Model.WellTypeDTO With {
                .Description = aEntity.DESCRIPTION,
                .Style = aEntity.STYLE,
                .AssignmentObjectType = aEntity.ASSIGNMENT_OBJ_TP,
                .LogHistory = aEntity.LOG_HS}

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

        Public Shared ReadOnly RndvRtCl_Default_Dto As Expression(Of Func(Of efm.RndvRtCl, bli.Model.RequestClassDTO)) =
            Function(aEntity) New bli.Model.RequestClassDTO With {
                .Description = aEntity.DESCRIPTION,
                .LogHistory = aEntity.LOG_HS,
                .UNIQUE_ID = aEntity.UNIQUE_ID}

        Private Shared ReadOnly RndvMtCm_Dto As Expression(Of Func(Of efm.RndvMtCm, bli.Model.CompetenceHeaderDTO)) =
            Function(aEntity) New bli.Model.CompetenceHeaderDTO With {
                .ID = aEntity.CM}
        Public Shared ReadOnly RndvMtCm_DtoCompiled As Func(Of efm.RndvMtCm, bli.Model.CompetenceHeaderDTO) = RndvMtCm_Dto.Compile()

        Public Shared ReadOnly RndvSt_KeysDto As Expression(Of Func(Of efm.RndvSt, bli.Model.SampleTypeKeysDTO)) =
            Function(aEntity) New bli.Model.SampleTypeKeysDTO With {
                .ID = aEntity.ID,
                .Version = aEntity.VERSION,
                .Description = aEntity.DESCRIPTION,
                .ShortDescription = aEntity.SHORT_DESC}

        Public Shared ReadOnly RndvTkList_Dto As Expression(Of Func(Of efm.RndvTk, bli.Model.TaskKeyDTO)) =
            Function(aEntity) New bli.Model.TaskKeyDTO With {
                .Version = aEntity.VERSION,
                .ShortDescription = aEntity.SHORT_DESC}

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

        Private Shared ReadOnly RndvFmLy_FullDto As Expression(Of Func(Of efm.RndvFmLy, bli.FWB.Model.FormulationLayoutDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationLayoutDTO With {
                .Request = aEntity.RQ,
                .Layout = aEntity.LY,
                .LayoutVersion = aEntity.LY_VERSION,
                .LayoutType = aEntity.LY_TP}
        Public Shared ReadOnly RndvFmLy_FullDtoCompiled As Func(Of efm.RndvFmLy, bli.FWB.Model.FormulationLayoutDTO) = RndvFmLy_FullDto.Compile()

        Private Shared ReadOnly RndvFtLy_FullDto As Expression(Of Func(Of efm.RndvFtLy, bli.FWB.Model.FormulationLayoutDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationLayoutDTO With {
                .Layout = aEntity.LY,
                .LayoutVersion = aEntity.LY_VERSION,
                .LayoutType = aEntity.LY_TP}
        Public Shared ReadOnly RndvFtLy_FullDtoCompiled As Func(Of efm.RndvFtLy, bli.FWB.Model.FormulationLayoutDTO) = RndvFtLy_FullDto.Compile()

        Public Shared ReadOnly RndvLyDetailsCPs_FullDto As Expression(Of Func(Of efm.RndvLyDetailsCPs, bli.FWB.Model.FormulationLayoutDTO)) =
            Function(aEntity) New bli.FWB.Model.FormulationLayoutDTO With {
                .Layout = aEntity.LY,
                .LayoutVersion = aEntity.LY_VERSION}
        Public Shared ReadOnly RndvLyDetailsCPs_FullDtoCompiled As Func(Of efm.RndvLyDetailsCPs, bli.FWB.Model.FormulationLayoutDTO) = RndvLyDetailsCPs_FullDto.Compile()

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
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ConditionSetConditionDTO, aTarget As efm.RndvCsCn) As efm.RndvCsCn
            If aTarget Is Nothing Then aTarget = New efm.RndvCsCn()
            aTarget.VALUE = aSource.Value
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
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.EquipmentTypeFullDTO, aTarget As efm.RndvEqTp) As efm.RndvEqTp
            If aTarget Is Nothing Then aTarget = New efm.RndvEqTp()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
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

        Public Shared Function Map(aSource As Global.RnD.Common.History.IExtendedAuditEntity, aTarget As bli.Model.HistoryDetailsDTO) As bli.Model.HistoryDetailsDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.HistoryDetailsDTO()
            aTarget.OldValue = aSource.OLD_VALUE
            aTarget.NewValue = aSource.NEW_VALUE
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
            aTarget.WARN_LEVEL = aSource.WarningLevel
            aTarget.WARN_UPFRONT = aSource.WarningUpfront
            aTarget.UPFRONT_VAL = aSource.UpfrontValue
            aTarget.UPFRONT_UNIT = aSource.UpfrontUnit
            aTarget.WARN_GRACE = aSource.WarningGrace
            aTarget.SEVERITY = aSource.Severity
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LayoutPreferenceDTO, aTarget As efm.RndvLyPref) As efm.RndvLyPref
            If aTarget Is Nothing Then aTarget = New efm.RndvLyPref()
            aTarget.LY = aSource.Layout
            aTarget.SEQ = aSource.Sequence
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.LifeCycleStatusDTO, aTarget As efm.RndvLcSs) As efm.RndvLcSs
            If aTarget Is Nothing Then aTarget = New efm.RndvLcSs()
            aTarget.LC = aSource.LifeCycleId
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
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.ACTIVE = aSource.Active
            aTarget.LOG_HS = aSource.LogHistory
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.GUID = aSource.GUID
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.PlateTypeWellCellDTO, aTarget As efm.RndvPltMtCells) As efm.RndvPltMtCells
            If aTarget Is Nothing Then aTarget = New efm.RndvPltMtCells()
            aTarget.PT = aSource.PlateTypeId
            aTarget.CELL = aSource.Cell
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.PlateTypeWellDTO, aTarget As efm.RndvPltWell) As efm.RndvPltWell
            If aTarget Is Nothing Then aTarget = New efm.RndvPltWell()
            aTarget.PT = aSource.PlateTypeId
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
            aTarget.CS = aSource.ConditionSet.GetValueOrDefault()
            aTarget.DESCRIPTION = aSource.Description
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.ProtocolTimePointDTO, aTarget As efm.RndvPtTp) As efm.RndvPtTp
            If aTarget Is Nothing Then aTarget = New efm.RndvPtTp()
            aTarget.PT = aSource.Protocol.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.TP = aSource.TimePoint
            aTarget.TP_UNIT = aSource.TimePointUnit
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

        Public Shared Function Map(aSource As efm.RndvChDpPa, aTarget As bli.Model.ChartDataPointParameterDTO) As bli.Model.ChartDataPointParameterDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ChartDataPointParameterDTO()
            aTarget.ParameterGroup = aSource.PG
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

        Public Shared Function Map(aSource As efm.RndvCn, aTarget As bli.Model.ConditionDTO) As bli.Model.ConditionDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ConditionDTO()
            aTarget.ID = aSource.CN
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.Description = aSource.DESCRIPTION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvCsCn, aTarget As bli.Model.ConditionSetConditionDTO) As bli.Model.ConditionSetConditionDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ConditionSetConditionDTO()
            aTarget.ConditionSet = aSource.CS
            aTarget.ConditionSequence = aSource.CS
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvCyStyle, aTarget As bli.Model.StyleDto) As bli.Model.StyleDto
            If aTarget Is Nothing Then aTarget = New bli.Model.StyleDto()
            aTarget.PropertyName = aSource.PROP_NAME
            aTarget.PropertyValue = aSource.PROP_VALUE
            aTarget.Sequence = aSource.SEQ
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
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvEqMr, aTarget As bli.Model.MeasurementRangesDTO) As bli.Model.MeasurementRangesDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.MeasurementRangesDTO()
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

        Public Shared Function Map(aSource As efm.RndvFmBomHeader, aTarget As bli.FWB.Model.FormulationBomHeaderDTO) As bli.FWB.Model.FormulationBomHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.FWB.Model.FormulationBomHeaderDTO()
            aTarget.Request = aSource.RQ
            aTarget.Location = aSource.LO
            aTarget.Alternative = aSource.ALTERNATIVE
            aTarget.BomUsage = aSource.BOM_USAGE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvFmFavorite, aTarget As efm.RndvFmMat) As efm.RndvFmMat
            If aTarget Is Nothing Then aTarget = New efm.RndvFmMat()
            aTarget.RQ = aSource.RQ
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LOG_HS = aSource.LOG_HS
            aTarget.WHAT = aSource.WHAT
            aTarget.WHAT_DESCRIPTION = aSource.WHAT_DESCRIPTION
            aTarget.TR_SEQ = aSource.TR_SEQ
            aTarget.EV_SEQ = aSource.EV_SEQ
            aTarget.EnableHistory = aSource.EnableHistory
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

        Public Shared Function Map(aSource As efm.RndvMtCellEqTp, aTarget As bli.Model.EquipmentTypeLinkDTO) As bli.Model.EquipmentTypeLinkDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EquipmentTypeLinkDTO()
            aTarget.EQ_TP = aSource.EQ_TP
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvMtEqTp, aTarget As bli.Model.EquipmentTypeLinkDTO) As bli.Model.EquipmentTypeLinkDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.EquipmentTypeLinkDTO()
            aTarget.EQ_TP = aSource.EQ_TP
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPl, aTarget As bli.Model.PlateForSampleAssignmentDTO) As bli.Model.PlateForSampleAssignmentDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateForSampleAssignmentDTO()
            aTarget.ShortDescription = aSource.SHORT_DESC
            aTarget.PlateTypeShortDescription = aSource.PT_SHORT_DESC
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

        Public Shared Function Map(aSource As efm.RndvPltMtCells, aTarget As bli.Model.PlateTypeWellCellDTO) As bli.Model.PlateTypeWellCellDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateTypeWellCellDTO()
            aTarget.PlateTypeId = aSource.PT
            aTarget.Cell = aSource.CELL
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPltWell, aTarget As bli.Model.PlateTypeWellDTO) As bli.Model.PlateTypeWellDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.PlateTypeWellDTO()
            aTarget.PlateTypeId = aSource.PT
            aTarget.WellType = aSource.WELL_TP.GetValueOrDefault()
            aTarget.Identification = aSource.IDENTIFICATION.GetValueOrDefault()
            aTarget.MethodDefinitionId = aSource.MT.GetValueOrDefault()
            aTarget.MethodDefinitionVersion = aSource.MT_VERSION.GetValueOrDefault()
            aTarget.SampleTypeId = aSource.ST.GetValueOrDefault()
            aTarget.SampleTypeVersion = aSource.ST_VERSION.GetValueOrDefault()
            aTarget.FixedPosition = aSource.FIXED_POSITION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPtCellIp, aTarget As bli.Model.ProtocolCellInfoProfileDTO) As bli.Model.ProtocolCellInfoProfileDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolCellInfoProfileDTO()
            aTarget.Protocol = aSource.PT
            aTarget.Version = aSource.IP_VERSION
            aTarget.InfoProfile = aSource.IP
            aTarget.InfoProfileVersion = aSource.IP_VERSION
            aTarget.Sequence = aSource.SEQ
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPtCs, aTarget As bli.Model.ProtocolConditionSetDTO) As bli.Model.ProtocolConditionSetDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolConditionSetDTO()
            aTarget.Protocol = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.ConditionSet = aSource.CS
            aTarget.Description = aSource.DESCRIPTION
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPtCsCn, aTarget As bli.Model.ProtocolConditionSetConditionDTO) As bli.Model.ProtocolConditionSetConditionDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolConditionSetConditionDTO()
            aTarget.Protocol = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.ConditionSet = aSource.CS
            aTarget.ConditionSequence = aSource.CS
            aTarget.Value = aSource.VALUE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvPtTp, aTarget As bli.Model.ProtocolTimePointDTO) As bli.Model.ProtocolTimePointDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.ProtocolTimePointDTO()
            aTarget.Protocol = aSource.PT
            aTarget.Version = aSource.VERSION
            aTarget.TimePoint = aSource.TP
            aTarget.TimePointUnit = aSource.TP_UNIT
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

        Public Shared Function Map(aSource As efm.RndvRqLo, aTarget As bli.Model.LocationTypeDTO) As bli.Model.LocationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationTypeDTO()
            aTarget.ID = aSource.LO
            aTarget.Sequence = aSource.SEQUENCE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvRtLo, aTarget As bli.Model.LocationTypeDTO) As bli.Model.LocationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationTypeDTO()
            aTarget.ID = aSource.LO
            aTarget.Sequence = aSource.SEQUENCE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvScLo, aTarget As bli.Model.LocationTypeDTO) As bli.Model.LocationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationTypeDTO()
            aTarget.ID = aSource.LO
            aTarget.Sequence = aSource.SEQUENCE
            Return aTarget
        End Function

        Public Shared Function Map(aSource As efm.RndvSchtEt, aTarget As bli.SchedulerTemplateEventTemplateFullDTO) As bli.SchedulerTemplateEventTemplateFullDTO
            If aTarget Is Nothing Then aTarget = New bli.SchedulerTemplateEventTemplateFullDTO()
            aTarget.SCHT = aSource.SCHT
            aTarget.Version = aSource.VERSION
            aTarget.ET = aSource.ET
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

        Public Shared Function Map(aSource As efm.RndvStLo, aTarget As bli.Model.LocationTypeDTO) As bli.Model.LocationTypeDTO
            If aTarget Is Nothing Then aTarget = New bli.Model.LocationTypeDTO()
            aTarget.ID = aSource.LO
            aTarget.Sequence = aSource.SEQUENCE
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

        Public Shared Function Map(aSource As efm.RndvUnit, aTarget As bli.Belmebex.Model.UnitDTO) As bli.Belmebex.Model.UnitDTO
            If aTarget Is Nothing Then aTarget = New bli.Belmebex.Model.UnitDTO()
            aTarget.Unit = aSource.UNIT
            aTarget.UnitType = aSource.UNIT_TP
            aTarget.ConversionFactor = aSource.CONV_FACTOR
            aTarget.LogHistory = aSource.LOG_HS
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

        Public Shared Function Map(aSource As efm.RndvWfTpIp, aTarget As bli.WorkflowTemplateInfoProfileHeaderDTO) As bli.WorkflowTemplateInfoProfileHeaderDTO
            If aTarget Is Nothing Then aTarget = New bli.WorkflowTemplateInfoProfileHeaderDTO()
            aTarget.WF_TP = aSource.WF_TP
            aTarget.Version = aSource.IP_VERSION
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

        Public Shared Function Map(aSource As bli.SchedulerTemplateEventTemplateFullDTO, aTarget As efm.RndvSchtEt) As efm.RndvSchtEt
            If aTarget Is Nothing Then aTarget = New efm.RndvSchtEt()
            aTarget.SCHT = aSource.SCHT.GetValueOrDefault()
            aTarget.VERSION = aSource.Version.GetValueOrDefault()
            aTarget.ET = aSource.ET.GetValueOrDefault()
            Return aTarget
        End Function

        Public Shared Function Map(aSource As bli.Model.StatusDTO, aTarget As efm.RndvSs) As efm.RndvSs
            If aTarget Is Nothing Then aTarget = New efm.RndvSs()
            aTarget.NAME = aSource.Name
            aTarget.DESCRIPTION = aSource.Description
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

        Public Shared Function Map(aSource As bli.Belmebex.Model.SynonymFullDTO, aTarget As efm.RndvSyn) As efm.RndvSyn
            If aTarget Is Nothing Then aTarget = New efm.RndvSyn()
            aTarget.SHORT_DESC = aSource.ShortDescription
            aTarget.DESCRIPTION = aSource.Description
            aTarget.LC = aSource.LifeCycle
            aTarget.LC_VERSION = aSource.LifecycleVersion
            aTarget.ACTIVE = aSource.Active
            aTarget.ALLOW_MODIFY = aSource.AllowModify
            aTarget.EFFECTIVE_FROM = aSource.EffectiveFrom
            aTarget.EFFECTIVE_TILL = aSource.EffectiveTill
            aTarget.UNIQUE_ID = aSource.UNIQUE_ID
            aTarget.LOG_HS = aSource.LogHistory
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
            aTarget.RP_VERSION = aSource.Version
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
    End Class

End Namespace
