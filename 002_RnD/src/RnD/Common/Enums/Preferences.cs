/*
 * Names preference kinds as fixed integers, ranging from list layouts and screen tabs to creation
 * rules, display flags and attribute layouts. Every member except DefaultAttributes carries an
 * explicit number, so a member's integer does not change if lines are reordered. The values run
 * from 0 to 84 and from 86 to 90. DefaultAttributes reuses 57, which is also the value of All.
 */
namespace RnD.Common.Enums
{
    /// <summary>
    /// Because DefaultAttributes and All share the value 57, a switch over this enum can hold a
    /// case label for only one of them, and either name compares equal to the same value.
    /// </summary>
    public enum Preferences
    {
        /// <summary>
        /// Value 0 is also default(Preferences), so an unset field of this type reads as
        /// sclistScLy.
        /// </summary>
        sclistScLy = 0,
        sclistPaLy = 1,
        sclistPaMeLy = 2,
        sclistPgLy = 3,
        rqlistSpLy = 4,
        rqlistPlLy = 5,
        paReanalysisLy = 6,
        meReanalysisLy = 7,
        sccreateScLy = 8,
        scCreatePg = 9,
        sclistTk = 10,
        rqcreateRqLy = 11,
        rqCreateSc = 12,
        rqlistTk = 13,
        rqlistRqLy = 14,
        rqlistScLy = 15,
        rqlistPaLy = 16,
        rqlistPgLy = 17,
        rqlistRqHeaderLy = 18,
        rqlistScHeaderLy = 19,
        rqlistPaAuLy = 20,
        wscreateWsLy = 21,
        wslistTk = 22,
        wsCreateSc = 23,
        wslistWsLy = 24,
        dclistDcLy = 25,
        dclistDcSeLy = 26,
        eqlistEqLy = 27,
        eqlistIntLy = 28,
        speclistSeLy = 29,
        framelistSeLy = 30,
        speclistTk = 31,
        speclistLy = 32,
        melistMeLy = 33,
        scpaspecLy = 34,
        chartStatHeaderLy = 35,
        resultValHeaderLy = 36,
        resultValPaAuLy = 37,
        resultValPref = 38,
        resultValScPaSpecLy = 39,
        selectDialogResult = 40,
        SelectDialogMultiS = 41,
        taskSearchWithUpper = 42,
        scListAssignTk = 43,
        wflistLy = 44,
        wflistTk = 45,
        schlistLy = 46,
        schlistTk = 47,
        schtlistSeLy = 48,
        schtlistLy = 49,
        plcreatePlLy = 50,
        pllistTk = 51,
        plCreateSc = 52,
        pllistPlLy = 53,
        plWellAllCells = 54,
        plWellDisplayLayout = 55,
        filterInWp = 56,
        /// <summary>
        /// All preferences, no filter on one of them.
        /// </summary>
        All = 57,
        /// <summary>
        /// The default layout of a layout type.
        /// </summary>
        DefaultLayoutIDForLayoutType_ = 58,
        /// <summary>
        /// The preference names the task, layout and sample screens store under their own name.
        /// </summary>
        SC_STR_LY_PR = 59,
        SC_WS_LY_PR = 60,
        SC_LIST_STP_LY_PR = 61,
        SC_LIST_GRID_LY_PR = 62,
        SC_LIST_PLT_GRID_LY_PR = 63,
        SC_POST_PREP_CTX_PR = 64,
        RPL_TYPE_PR = 65,
        DC_LY_PR = 66,
        CREATE_SC_LY_PR = 67,
        SC_SS_LY_PR = 68,
        SC_ACTIVE_CHECKBOX_SELECTION_ENABLED = 69,
        RQ_STR_LY_PR = 70,
        RQ_SAMPLE_SS_LY_PR = 71,
        RQ_DC_LY_PR = 72,
        RQ_SS_LY_PR = 73,
        RQ_WF_LY_PR = 74,
        PLT_GRID_PL = 75,
        PLT_BOARD_PL = 76,
        RQ_LIST_ACT_LY_PR = 77,
        acLayout = 78,
        enquirylistLy = 79,
        palistLy = 80,
        pricebookLy = 81,
        spectabAssiStates = 82,
        DisplayOnlyCurrentRnDSampleAnalysis = 83,
        ShowFullWellPosition = 84,
        /// <summary>
        /// The attribute layout a parameter's attributes default to: the same value as All, which
        /// ISampleParameterAttributes.HasLayoutBasedAttributes takes by default.
        /// </summary>
        DefaultAttributes = All,
        /// <summary>
        /// Numbering resumes at 86, so no member has the value 85. Casting 85 to Preferences still
        /// compiles and runs, but Enum.IsDefined returns false for it.
        /// </summary>
        QuickCreateAttributes = 86,
        Attributes = 87,
        Parameters = 88,
        SampleParameterAttributes = 89,
        LayoutDetail = 90
    }
}
