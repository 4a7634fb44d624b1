' Names the system settings the business layer can refer to, each bound to its key text by a
' Description attribute. The members are numbered 0 to 96 in one unbroken sequence, so each
' member's position is also its value. The member names are readable aliases, and the Description
' strings hold the keys themselves. Code that needs the key reads the attribute through
' System.ComponentModel rather than using the member name, since the two often differ in spelling
' and word order.
Imports System.ComponentModel

Namespace Utilities
    ''' <summary>
    ''' Friend, so it can be used only inside this assembly. The integer values are set explicitly,
    ''' so reordering the lines does not change any value.
    ''' </summary>
    Friend Enum SystemSettings
        ''' <summary>
        ''' Each Description string is the key for the member below it; changing the string changes
        ''' which setting the member refers to, while the member name can change freely.
        ''' </summary>
        <Description("AFT_ALREADY_ASSIGNED")>
        AftAlreadyAssigned = 0
        <Description("ALLOW_ME_CORRECTION")>
        AllowMethodCorrection = 1
        <Description("ARCHIVE_DATABASE")>
        ArchiveDatabase = 2
        <Description("ARCHIVE_DIR")>
        ArchiveDirectory = 3
        <Description("CASCADE_READONLY")>
        CascadeReadOnly = 4
        <Description("CLIENT_EVMGR_USED")>
        ClientEventManagerUsed = 5
        <Description("COMPONENT_TTL")>
        ComponentTitle = 6
        <Description("CONCAT_CHAR")>
        ConcatenationCharacter = 7
        ''' <summary>
        ''' These five keys differ only in the symbol after the shared prefix, so the Description
        ''' text is the only thing that tells them apart.
        ''' </summary>
        <Description("CONV_FACTOR_~")>
        ConversionFactorTilda = 8
        <Description("CONV_FACTOR_<")>
        ConversionFactorLess = 9
        <Description("CONV_FACTOR_<<")>
        ConversionFactorLessLess = 10
        <Description("CONV_FACTOR_>")>
        ConversionFactorGreater = 11
        <Description("CONV_FACTOR_>>")>
        ConversionFactorGreaterGreater = 12
        <Description("COPY_EST_COST")>
        CopyEstimatedCost = 13
        <Description("COPY_EST_TIME")>
        CopyEstimatedTime = 14
        <Description("DBA_EMAILADDRESS")>
        DbaEmailAddress = 15
        <Description("DBA_NAME")>
        DbaName = 16
        <Description("DEFAULT_FORMAT")>
        DefaultFormat = 17
        <Description("DEFAULT_TIMEZONE")>
        DefaultTimeZone = 18
        <Description("DISPLAY_MECELL_UNIT")>
        DisplayMethodCellUnit = 19
        <Description("EFF_FROM_DELAY")>
        EffFromDelay = 20
        <Description("EFF_FROM_DELAY_UNIT")>
        EffFromDelayUnit = 21
        <Description("EL_QUALIFICATIONS")>
        ElQualifications = 22
        <Description("ENABLE_TZ_CONVERSION")>
        EnableTimezoneConversion = 23
        ''' <summary>
        ''' The member name says "Pooling" while its key says "POLLINGINTERVAL"; the key text is
        ''' what the Description carries.
        ''' </summary>
        <Description("EQCA_POLLINGINTERVAL")>
        EqcaPoolingInterval = 24
        <Description("EVENT_MGRS_TO_START")>
        EventManagersToStart = 25
        <Description("EVMGRS_1QBYINSTANCE")>
        EventManagers1QbyInstance = 26
        <Description("EVMGRS_COLLECTSTAT")>
        EventManagersCollectStat = 27
        <Description("EVMGRS_EV_IN_BULK")>
        EventManagersEventsInBulk = 28
        <Description("EVMGRS_POLLING_ON")>
        EventManagersPollingOn = 29
        <Description("EVMGRS_POLLINGINTERV")>
        EventManagersPollingInterval = 30
        ''' <summary>
        ''' These suffix keys are listed under their member names, which is why they sit between the
        ''' event-manager and job keys rather than with the other keys starting with that letter.
        ''' </summary>
        <Description("SUFFIX_HDTCT")>
        HighDetectionLimit = 31
        <Description("SUFFIX_HDTRM")>
        HighDeterminationLimit = 32
        <Description("JOB_SETCONCUSTOMPAR")>
        JobSetConCustomParameter = 33
        <Description("JOBS_DATE_FORMAT")>
        JobsDateFormat = 34
        <Description("JOBS_TSLTZ_FORMAT")>
        JobsTsltzFormat = 35
        <Description("JOBS_TSTZ_FORMAT")>
        JobsTstzFormat = 36
        <Description("SUFFIX_LDTCT")>
        LowDetectionLimit = 37
        <Description("SUFFIX_LDTRM")>
        LowDeterminationLimit = 38
        ''' <summary>
        ''' Unlike its neighbours, this member has no Description attribute, so it has no key text
        ''' of its own.
        ''' </summary>
        LDetermLimitTitle = 39
        <Description("LABEL_RQ_DATE1")>
        LabelRequestDate1 = 40
        <Description("LABEL_RQ_DATE2")>
        LabelRequestDate2 = 41
        <Description("LABEL_RQ_DATE3")>
        LabelRequestDate3 = 42
        <Description("LABEL_RQ_DATE4")>
        LabelRequestDate4 = 43
        <Description("LABEL_RQ_DATE5")>
        LabelRequestDate5 = 44
        <Description("LABEL_SC_DATE1")>
        LabelSampleDate1 = 45
        <Description("LABEL_SC_DATE2")>
        LabelSampleDate2 = 46
        <Description("LABEL_SC_DATE3")>
        LabelSampleDate3 = 47
        <Description("LABEL_SC_DATE4")>
        LabelSampleDate4 = 48
        <Description("LABEL_SC_DATE5")>
        LabelSampleDate5 = 49
        <Description("LABEL_SPECA")>
        LabelSpecA = 50
        <Description("LABEL_SPECB")>
        LabelSpecB = 51
        <Description("LABEL_SPECC")>
        LabelSpecC = 52
        <Description("LABEL_WS_DATE1")>
        LabelWorksheetDate1 = 53
        <Description("LABEL_WS_DATE2")>
        LabelWorksheetDate2 = 54
        <Description("LABEL_WS_DATE3")>
        LabelWorksheetDate3 = 55
        <Description("LABEL_WS_DATE4")>
        LabelWorksheetDate4 = 56
        <Description("LABEL_WS_DATE5")>
        LabelWorksheetDate5 = 57
        <Description("LIMSADMIN_NAME")>
        LimsAdministratorName = 58
        <Description("LOG_EV")>
        LogEvents = 59
        <Description("LOG_LC_ACTIONS")>
        LogLifecycleActions = 60
        ''' <summary>
        ''' The member name is spelled "Chunck" while its key says "CHUNK"; the two do not have to
        ''' match.
        ''' </summary>
        <Description("MAIN_LIST_CHUNK_SIZE")>
        MainListChunckSize = 61
        <Description("MASK_PROMPT_SYMBOL")>
        MaskPromptSymbol = 62
        <Description("METHOD_NAVIGATOR")>
        MethodNavigator = 63
        <Description("NEWVERSIONMGR_INTERV")>
        NewVersionManagerInterval = 64
        <Description("ON_LINE_SQC")>
        OnLineSqc = 65
        <Description("PA_COPY_RESULTS")>
        ParameterCopyResults = 66
        <Description("PERCENTAGE_FORMAT")>
        PercentageFormat = 67
        <Description("POLLING_INTERVAL")>
        PollingInterval = 68
        <Description("PREAMBLE")>
        Preamble = 69
        <Description("RNDSUITEENABLED")>
        RndsuiteEnabled = 70
        <Description("RNDTOLERANCE")>
        RndTolerance = 71
        ''' <summary>
        ''' The member name is spelled "Cascase" while its key says "CASCADE"; as elsewhere, the key
        ''' text is what the Description carries.
        ''' </summary>
        <Description("RQDELETECASCADEONSC")>
        RequestDeleteCascaseOnSample = 72
        <Description("SAP_FOLDER")>
        SapFolder = 73
        <Description("SAP_INTERF_USED")>
        SapInterfaceUsed = 74
        <Description("SAP_WORKLIST_FILTER")>
        SapWorklistFilter = 75
        <Description("SAP_WORKLISTINTERVAL")>
        SapWorkListInterval = 76
        <Description("SCPLAN_SCCREATEIC")>
        SamplePlanCreateInfoCard = 77
        <Description("SCPLAN_SCCREATEPG")>
        SamplePlanCreatePropertyGroup = 78
        <Description("SDCELLTEXT")>
        StudyCellText = 79
        <Description("SEARCH_DAYSKEEPINHIS")>
        SearchDaysKeepInHistory = 80
        <Description("SMTP_DOMAIN")>
        SMTPDomain = 81
        <Description("SMTP_SENDER")>
        SMTPSender = 82
        <Description("SMTP_SERVER")>
        SMTPServer = 83
        <Description("SQC_POINTS_ABOVE_AVG")>
        SqcPointsAboveAverage = 84
        <Description("SQC_POINTS_BELOW_AVG")>
        SqcPointsBelowAverage = 85
        <Description("SQC_POINTS_FALLING")>
        SqcPointsFalling = 86
        <Description("SQC_POINTS_OUT_2S")>
        SqcPointsOut2S = 87
        <Description("SQC_POINTS_OUT_3S")>
        SqcPointsOut3S = 88
        <Description("SQC_POINTS_RISING")>
        SqcPointsRising = 89
        <Description("STATES_TO_SIGN_OFF")>
        StatesToSignOff = 90
        <Description("UC_KEEPTRYINGTIMEOUT")>
        UniqueCodeKeepTryingTimeout = 91
        <Description("UL_LOG_TO_FILE")>
        UlLogToFile = 92
        <Description("UL_POLLING_INTERVAL")>
        UlPollingInterval = 93
        <Description("UL_TRACING_ON")>
        UlTracingOn = 94
        ''' <summary>
        ''' Two separate keys: one for the general version and one with the RND suffix, with
        ''' consecutive values 95 and 96.
        ''' </summary>
        <Description("VERSION")>
        Version = 95
        <Description("VERSION_RND")>
        VersionRnd = 96
    End Enum
End Namespace
