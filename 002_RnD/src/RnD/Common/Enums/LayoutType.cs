/*
 * Names each kind of layout and, through its Description, the short lowercase code it goes by,
 * such as sclist for SampleList. Members are numbered from 0 in declaration order, so adding one
 * anywhere but the end renumbers all that follow. The later groups carry no Description, and the
 * last two members reuse earlier numbers as aliases.
 */
using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{   /// <summary>
    /// Defines types of layouts.
    /// </summary>
    [YAXEnumDefaultValue(0)]
    public enum LayoutType
    {
        /// <summary>
        /// Undefined is 0, the value named in the YAXLib default attribute above, and its code is
        /// empty.
        /// </summary>
        [Description("")]
        Undefined,
        [Description("bomitemlist")]
        BomItemList,
        [Description("chlist")]
        ChartList,
        [Description("dclist")]
        DocumentList,
        [Description("eqintlist")]
        EquipmentInterventionList,
        [Description("eqlist")]
        EquipmentList,
        [Description("framelist")]
        FrameList,
        [Description("melist")]
        MethodList,
        [Description("materiallist")]
        MaterialList,
        [Description("palist")]
        ParameterList,
        [Description("pglist")]
        ParameterGroupList,
        /// <summary>
        /// The three pivot table headers, this one and those for samples and formulations, share
        /// the rnd_xx_header code shape rather than a list suffix.
        /// </summary>
        [Description("rnd_rq_header")]
        PivotTableRQHeader,
        [Description("rnd_sc_header")]
        PivotTableSCHeader,
        [Description("rqcreate")]
        RequestCreation,
        [Description("rqlist")]
        RequestList,
        [Description("sccreate")]
        SampleCreation,
        [Description("sclist")]
        SampleList,
        [Description("scpaspec")]
        SampleParameterSpecifications,
        [Description("sdcreate")]
        StudyCreation,
        /// <summary>
        /// SpecificationList is 19, the number the Specification alias at the end also takes.
        /// </summary>
        [Description("speclist")]
        SpecificationList,
        [Description("specpplist")]
        SpecificationParameterList,
        [Description("wscreate")]
        WorkSheetCreation,
        [Description("wsdetails")]
        WorkSheetDetails,
        [Description("wslist")]
        WorkSheetList,
        [Description("iplist")]
        InfoProfileList,
        [Description("pareanalysis")]
        ParameterReanalysis,
        [Description("mereanalysis")]
        MethodReanalysis,
        /// <summary>
        /// PivotTableParameterAttributes is coded rqlistpaau, a request list code with a suffix,
        /// not a pivot header code.
        /// </summary>
        [Description("rqlistpaau")]
        PivotTableParameterAttributes,
        [Description("enquirylist")]
        EnquiryList,
        [Description("complist")]
        SpecificationComponentList,
        [Description("fmlist")]
        FormulationList,
        /// <summary>
        /// Component at the end reuses this value, 31, and the code component, so turning 31 back
        /// into a name may give either member.
        /// </summary>
        [Description("component")]
        ComponentListComponents,
        [Description("rnd_fm_header")]
        PivotTableFMHeader,
        [Description("fmcreate")]
        FormulationCreation,
        /// <summary>
        /// This code keeps mixed case, chStatisticsHeader, unlike the lowercase codes around it.
        /// </summary>
        [Description("chStatisticsHeader")]
        ChartStatistics,
        [Description("fmnode")]
        FormulationNode,
        [Description("aulist")]
        AttributeList,
        [Description("pclist")]
        Pricebook,
        [Description("atplist")]
        AssignTestPlan,
        [Description("wflist")]
        WorkflowList,
        [Description("schlist")]
        SchedulerList,
        [Description("schtlist")]
        SchedulerTemplateList,
        [Description("plwell")]
        PlateWell,
        [Description("pllist")]
        PlateList,
        [Description("plcreate")]
        PlateCreation,
        [Description("pamelist")]
        ParameterMethodList,
        [Description("bomheader")]
        BomHeader,
        /// <summary>
        /// DocumentListView is the last member with a code; every member after it, up to the
        /// aliases, has no Description attribute.
        /// </summary>
        [Description("dclistview")]
        DocumentListView,
        /// <summary>
        /// The substance list of an unmixture.
        /// </summary>
        [Description("siunmixturesubstance")]
        SiUnmixtureSubstance,
        /// <summary>
        /// The layouts the sample, request and plate task preferences offer; each stored under its name.
        /// </summary>
        SAMPLE_STORAGE_LAYOUT,
        BASIC_STEP_LAYOUT,
        NO_COUNT_GRID_LAYOUT,
        NO_COUNT_PLATE_GRID_LAYOUT,
        REPLICATES_BOARD,
        DATA_COLLECTION_LAYOUT,
        DERIVATIVE_SAMPLE_SHIPPING_LAYOUT,
        STORAGE_LAYOUT_TREE,
        REQUEST_SAMPLE_SHIPPING_LAYOUT,
        REQUEST_DATA_COLLECTION_LAYOUT,
        REQ_WF_LAYOUT,
        PLT_BOARD_PL,
        /// <summary>
        /// ConfirmationLayoutDetail sits in the task layout group but is the only mixed-case name
        /// in it.
        /// </summary>
        ConfirmationLayoutDetail,
        /// <summary>
        /// Formulation workbench layouts (009); no caller shows their stored names.
        /// </summary>
        Material,
        Formulation,
        Deployment,
        PARTICIPANTS,
        FormulationDietaryLaws,
        FormulationInput,
        FormulationOutput,
        FormulationCalculations,
        DefaultComponent,
        GridLayout,
        /// <summary>
        /// ComponentCompositionGrid ends the implicitly numbered members; the aliases below take
        /// explicit earlier numbers and so shift nothing.
        /// </summary>
        ComponentCompositionGrid,
        /// <summary>
        /// Component: the same value as ComponentListComponents.
        /// </summary>
        [Description("component")]
        Component = ComponentListComponents,
        /// <summary>
        /// Specification: the same value as SpecificationList.
        /// </summary>
        [Description("speclist")]
        Specification = SpecificationList
    }
}
