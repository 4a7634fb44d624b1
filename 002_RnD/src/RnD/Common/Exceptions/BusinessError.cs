using System.CodeDom.Compiler;

namespace RnD.Common.Exceptions
{
    [GeneratedCode("DbAPI", "v1.0")]
    public enum BusinessError
    {
        /// <summary>
        /// Generic failure
        /// </summary>
        GenFail = 1,

        /// <summary>
        /// 'No such [object]'
        /// </summary>
        NoObject = 2,
        NoAccess = 3,

        /// <summary>
        /// 'Readonly - no write access'
        /// </summary>
        Readonly = 4,

        /// <summary>
        /// 'Not modifiable by setting'
        /// </summary>
        NotModifiable = 5,

        /// <summary>
        /// 'Not (already) active'
        /// </summary>
        NotActive = 6,

        /// <summary>
        /// 'In use [in ...]'
        /// </summary>
        InUse = 7,
        InTxn = 8,

        /// <summary>
        /// 'Undefined object type'
        /// </summary>
        NoObjTp = 9,

        /// <summary>
        /// 'Undefined object identification'
        /// </summary>
        NoObjId = 10,

        /// <summary>
        /// 'No record/s or wrong '
        /// </summary>
        NoRecords = 11,

        /// <summary>
        /// 'Wrong nr of records in row'
        /// </summary>
        NrOfRows = 12,

        /// <summary>
        /// 'Cursor not filled or wrong index'
        /// </summary>
        NoCursor = 13,

        /// <summary>
        /// 'Invalid state transition'
        /// </summary>
        Transition = 14,
        WhereClause = 15,

        /// <summary>
        /// 'Object and LC do not match'
        /// </summary>
        ObjectLCMatch = 16,

        /// <summary>
        /// 'Object and Ss do not match'
        /// </summary>
        ObjectSsMatch = 17,

        /// <summary>
        /// 'Not authorised for object or state'
        /// </summary>
        NotAuthorised = 18,
        NoLC = 19,
        BTxnOn = 20,
        TxnNotBegun = 21,
        NoUsedObject = 22,
        NotFound = 23,
        Up = 24,
        SysDefaults = 25,
        NextRows = 26,

        /// <summary>
        /// 'Object type not in list'
        /// </summary>
        ObjTp = 27,
        PartialSave = 28,
        AllowAnyPp = 29,
        ModUpdate = 30,
        ModInsert = 31,
        ModDelete = 32,
        NoMainObj = 33,
        FloatToString = 34,
        InvalModFlag = 35,
        NotImplemented = 36,
        AllowAnyPr = 37,
        OutOfCalendar = 38,
        NoSs = 39,
        ReservedId = 40,
        EvMgrStartNotAuthorised = 41,
        EvMgrNotStarted = 42,
        InvalidDate = 43,
        DateMultiplMatch = 44,

        /// <summary>
        /// 'Date is invalid. Validity: between '1.1.1930' and '31.12.2039'. Format of SQL Text date is: DD.MM.YYYY'
        /// </summary>
        InvalidDateFormat = 45,
        OpActive = 50,
        NewNodeNotZero = 51,
        NoDelimitOverf = 52,
        AllowAnyMt = 53,
        NotInTransaction = 54,
        Dd = 55,
        UpOne = 56,
        UpInUse = 57,
        InValidKey = 58,
        TooManyUsers = 59,
        LicExpired = 60,
        RecursiveData = 61,
        AlreadyExists = 62,
        TrSeq = 63,
        ObjectLCVersionMatch = 64,
        SetConnection = 65,
        DeadlockDetected = 66,
        AlreadyCheckedOut = 68,
        NotCheckedOut = 69,
        ValueListTp = 70,
        DefValueTp = 71,
        AuLevel = 72,
        InheritAu = 73,
        LogHs = 74,
        Template = 75,
        Protected = 76,
        Hidden = 77,
        AllowModify = 78,
        Active = 79,
        Ar = 80,
        InheritGk = 81,
        NoChange = 82,
        NoDefValue = 83,
        UpPref = 84,
        SelColsInvalid = 85,
        NoWriteAccess = 86,
        UserNotActive = 87,
        UpNotActive = 88,
        Selected = 89,
        MissingPrMt = 90,
        MultiSelect = 91,
        InvalidName = 92,
        AutoRefresh = 93,
        LogHsDetails = 94,
        EmptySave = 95,
        UqShortcutKey = 100,
        NoAuName = 110,
        SingleValued = 111,
        NewValAllowed = 112,
        StoreDb = 113,
        RunMode = 114,
        Uc = 120,
        EditAllowed = 121,
        FixedLength = 122,
        UcStructure = 123,
        SeqMaxMinValue = 124,
        SeqIncr = 125,
        HighCntNotNull = 126,
        UqDefMaskFor = 127,
        DspTp = 130,
        Lu = 131,
        DataTp = 132,
        Mandatory = 133,
        UqLu = 134,
        UqSs = 135,
        TdDelay = 170,
        ConfirmUserId = 171,
        CalcMethod = 172,
        DelayUnit = 173,
        LogExceptions = 174,
        AllowAdd = 175,
        IgnoreOther = 176,
        FreqTp = 177,
        InvertFreq = 178,
        StFreq = 179,
        ConfirmAssign = 190,
        AddMissingPr = 191,
        RemoveExtraCpr = 192,
        SpecSet = 193,
        FreqVal = 194,
        LastCnt = 195,
        FreqUnit = 196,
        IsPp = 197,
        NeverCreateMethods = 198,
        NoPpkeyId = 199,
        StPpNotAuthorised = 200,
        AutoRecalc = 210,
        Calibration = 211,
        CellTp = 212,
        InputTp = 213,
        Align = 214,
        CreateNew = 215,
        SaveTp = 216,
        Circular = 217,
        ConfirmComplete = 218,
        NotCurrentMethod = 219,
        AutoCreateCells = 220,
        MeResultEditable = 221,
        ChgPwd = 230,
        DefineMenu = 231,
        ConfirmChgSs = 232,
        SkipMandatory = 233,
        Us = 234,
        Fa = 235,
        RuleTp = 236,
        RuleVal = 237,
        RuleOk = 238,
        RuleNok = 239,
        Tk = 240,
        InValidUser = 241,
        InvalidUp = 242,

        /// <summary>
        /// 'Inherit flag must be either 'J' or 'J/D'
        /// </summary>
        InheritFlag = 243,
        IsEnabled = 244,
        DbaUser = 245,

        /// <summary>
        /// 'Invalid dd. Please update acordingly.'
        /// </summary>
        InvalidDd = 246,

        /// <summary>
        /// 'Invalid password'
        /// </summary>
        InvalidPassword = 247,
        UniqueGk = 250,
        QCheckAu = 251,
        GkStructExist = 252,
        Password = 253,
        EntryAction = 270,
        EntryTp = 271,
        EventTp = 290,
        EvMgrTp = 291,
        EvMgrPublic = 292,
        UserExist = 310,
        IsUser = 311,
        NoViews = 312,
        NoPackages = 313,
        StructCreated = 315,
        NoTaDbaUser = 316,
        ColTp = 321,
        ColAsc = 322,
        UsConnected = 323,
        UsInUpConnected = 324,
        InvalWsModFlag = 350,
        MaxRowsOverflow = 351,
        SCCounter = 352,
        MinRows = 353,
        MaxRows = 354,
        Complete = 355,
        WsLy = 356,

        /// <summary>
        /// 'Invalid row_nr: <rd x>'
        /// </summary>
        InvalidRowNr = 357,
        SCCreate = 358,
        WsAlreadyExist = 359,
        NoDfltMaskForWs = 360,
        MultDefMaskForWs = 361,
        ICAlreadyExist = 400,
        IiAlreadyExist = 401,
        ManuallyAdded = 440,
        ManuallyEntered = 441,
        AddMethodsNotAllowed = 450,
        NoDfltMaskForSC = 500,
        MultDefMaskForSC = 501,
        SCAlreadyExist = 502,
        RqDoesNotExist = 503,
        SelectEq = 600,
        DetailsExist = 601,
        Plausibility = 602,
        Completed = 603,
        MeAlreadyExist = 604,
        RelLowDev = 630,
        RelHighDev = 631,
        NoResuLt = 632,
        AllowAnyMe = 633,
        PgConfirmAssign = 634,
        PgAlreadyExist = 635,
        PaAlreadyExist = 670,
        AllowAnySt = 700,
        AllowNewSC = 701,
        AddStPp = 702,
        RqAlreadyExist = 730,
        NoDfltMaskForRq = 731,
        MultDefmAskForRq = 732,
        CopyFlag = 750,
        DeleteFlag = 751,
        NoEof = 752,
        InvalidSection = 770,
        NoParentObject = 771,
        InvalidRow = 772,
        InvalidVariable = 773,
        CreateSetting = 774,
        InvalidId = 775,
        UseEq = 800,
        CalibrateEq = 801,
        CaWarnLevel = 802,
        MtUsedInIntervention = 803,
        CaInProgress = 804,
        CopyIC = 851,
        CopyPg = 852,
        CopySC = 853,
        StopLCEvaluation = 890,
        StopEvMgr = 891,
        NoObjVersion = 901,
        NoCurrentADVersion = 902,
        NoCurrentAuVersion = 903,
        NoCurrentEqVersion = 904,
        NoCurrentIeVersion = 905,
        NoCurrentIpVersion = 906,
        NoCurrentLCVersion = 907,
        NoCurrentMtVersion = 908,
        NoCurrentPpVersion = 909,
        NoCurrentPrVersion = 910,
        NoCurrentRtVersion = 911,
        NoCurrentStVersion = 912,
        NoCurrentTkVersion = 913,
        NoCurrentUpVersion = 914,
        NoCurrentWTVersion = 915,
        NoCurrentPTVersion = 916,
        NoCurrentCYVersion = 917,
        ADVersion = 925,
        AuVersion = 926,
        EqVersion = 927,
        IeVersion = 928,
        IpVersion = 929,
        LCVersion = 930,
        MtVersion = 931,
        PpVersion = 932,
        PrVersion = 933,
        RtVersion = 934,
        StVersion = 935,
        TkVersion = 936,
        UpVersion = 937,
        WTVersion = 938,
        NotAllowedIn21Cfr11 = 939,
        PTVersion = 940,
        CYVersion = 941,
        PartialChartSave = 961,
        ChartNotModifiable = 962,
        SqcRuleViolated = 963,
        NullTimePoint = 1001,
        TpUnit = 1002,
        SdAlreadyExist = 1003,
        NoDfltMaskForSd = 1004,
        MultDefMaskForSd = 1005,
        InvalidCsNode = 1006,
        InvalidTpNode = 1007,
        NewTpNodeNotZero = 1008,
        NewCsNodeNotZero = 1009,
        /// <summary>
        /// The database lacks a row the event manager (011) needs, such as a lifecycle status.
        /// </summary>
        DatabaseError = 1010,

        // Errors the business layer (016) raises that the database API has no number for.
        /// <summary>
        /// Cannot Create Info Card Without Information Profile Values
        /// </summary>
        CANNOT_CREATE_INFO_CARD_WITHOUT_INFORMATION_PROFILE_VALUES,
        /// <summary>
        /// Entry Never Selected
        /// </summary>
        EntryNeverSelected,
        /// <summary>
        /// Format Not Supported
        /// </summary>
        FormatNotSupported,
        /// <summary>
        /// Generic Formatting Error
        /// </summary>
        GenericFormattingError,
        /// <summary>
        /// Invalid Data
        /// </summary>
        InvalidData,
        /// <summary>
        /// Invalid Number
        /// </summary>
        InvalidNumber,
        /// <summary>
        /// Invalid Value
        /// </summary>
        InvalidValue,
        /// <summary>
        /// Labware Trk Id Empty
        /// </summary>
        LabwareTrkIdEmpty,
        /// <summary>
        /// Object Concurrency Conflict
        /// </summary>
        ObjectConcurrencyConflict,
        /// <summary>
        /// Refresh
        /// </summary>
        Refresh,
        /// <summary>
        /// Specification info card and info field errors (020).
        /// </summary>
        ErrorInvalidProtected,
        ErrorInvalidHiddenProperty,
        ObjectNotFoundEventLogging,
        InfoFieldDefaultValueTypeNotSpecified
    }
}
