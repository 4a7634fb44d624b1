using System;
using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    using RnD.Common.Attributes;

    /// <summary>
    /// Defines the object types.
    /// </summary>
    [YAXEnumDefaultValue(0)]
    public enum ObjectType
    {
        /// <summary>
        /// Descriptions are the short object codes used for storage and lookup. Undefined is zero
        /// with an empty code and is the YAXLib fallback.
        /// </summary>
        [Description("")]
        Undefined,
        [Description("au")]
        Attribute,
        [Description("dc")]
        Document,
        [Description("ic")]
        InfoCard,
        [Description("ii")]
        InfoField,
        [Description("ie")]
        InfoFieldDefinition,
        [Description("ip")]
        InfoProfile,
        [Description("lc")]
        LifeCycle,
        /// <summary>
        /// Depth attributes set where a type sits in the operational or configurational hierarchy;
        /// the first number is its level and the second tells a plain object (0) from its link
        /// object (1).
        /// </summary>
        [Description("pa")]
        [OperationalDepthLevel(3 ,0)]
        Parameter,
        /// <summary>
        /// Configurational counterpart of Parameter, at level 3.
        /// </summary>
        [Description("pr")]
        [ConfigurationalDepthLevel(3, 0)]
        ParameterDefinition,
        [Description("pg")]
        [OperationalDepthLevel(2, 0)]
        ParameterGroup,
        [Description("pp")]
        [ConfigurationalDepthLevel(2, 0)]
        ParameterProfile,
        /// <summary>
        /// Report and Request are both at operational level 0.
        /// </summary>
        [Description("rp")]
        [OperationalDepthLevel(0, 0)]
        Report,
        [Description("rq")]
        [OperationalDepthLevel(0, 0)]
        Request,
        [Description("rqic")]
        RequestInfoCard,
        [Description("rqii")]
        RequestInfoField,
        /// <summary>
        /// Top of the configurational chain: request template 0, sample type 1, parameter profile
        /// 2, parameter definition 3, method definition 4.
        /// </summary>
        [Description("rt")]
        [ConfigurationalDepthLevel(0, 0)]
        RequestTemplate,
        /// <summary>
        /// Operational chain: request 0, sample 1, parameter group 2, parameter 3, method 4.
        /// </summary>
        [Description("sc")]
        [OperationalDepthLevel(1, 0)]
        Sample,
        [Description("scic")]
        SampleInfoCard,
        [Description("scii")]
        SampleInfoField,
        [Description("st")]
        [ConfigurationalDepthLevel(1, 0)]
        SampleType,
        [Description("tk")]
        Task,
        [Description("uc")]
        UniqueCodeMask,
        [Description("up")]
        UserProfile,
        [Description("sd")]
        Study,
        [Description("mt")]
        [ConfigurationalDepthLevel(4, 0)]
        MethodDefinition,
        [Description("me")]
        [OperationalDepthLevel(4, 0)]
        Method,
        [Description("ws")]
        Worksheet,
        /// <summary>
        /// A second value of 1 marks the link between level n and n+1; for example 0,1 joins
        /// request template to sample type.
        /// </summary>
        [Description("rtst")]
        [ConfigurationalDepthLevel(0, 1)]
        RequestTemplateSampleType,
        [Description("stpp")]
        [ConfigurationalDepthLevel(1, 1)]
        SampleTypeParameterProfile,
        [Description("pppr")]
        [ConfigurationalDepthLevel(2, 1)]
        ParameterProfileParameterDefinition,
        [Description("prmt")]
        [ConfigurationalDepthLevel(3, 1)]
        ParameterDefinitionMethodDefinition,
        [Description("mtcell")]
        MethodCellDefinition,
        [Description("mecell")]
        MethodCell,
        /// <summary>
        /// Operational links follow the same rule; 0,1 joins request to sample.
        /// </summary>
        [Description("rqsc")]
        [OperationalDepthLevel(0, 1)]
        RequestSample,
        [Description("scpp")]
        [OperationalDepthLevel(1, 1)]
        SampleParameterGroup,
        [Description("scpa")]
        [OperationalDepthLevel(2, 1)]
        SampleParameter,
        [Description("scme")]
        [OperationalDepthLevel(3, 1)]
        SampleMethod,
        [Description("pt")]
        Protocol,
        [Description("cn")]
        Condition,
        [Description("cs")]
        ConditionSet,
        [Description("lo")]
        Location,
        [Description("ptip")]
        ProtocolInfoProfile,
        [Description("ptcs")]
        ProtocolConditionSet,
        [Description("pttp")]
        ProtocolTimePoint,
        [Description("ptcellip")]
        ProtocolCellInfoProfile,
        [Description("ptcellpp")]
        ProtocolCellParameterProfile,
        [Description("ptcellst")]
        ProtocolCellSampleType,
        [Description("sdcellsc")]
        StudyCellSample,
        [Description("us")]
        User,
        [Description("wt")]
        WorksheetType,
        [Description("scau")]
        SampleAttribute,
        [Description("rqau")]
        RequestAttribute,
        [Description("meau")]
        MethodAttribute,
        [Description("wsic")]
        WorksheetInfoCard,
        [Description("wsii")]
        WorksheetInfoField,
        [Description("wsau")]
        WorksheetAttribute,
        [Description("cy")]
        ChartType,
        [Description("ch")]
        Chart,
        [Description("dp")]
        DataPoint,
        [Description("wp")]
        Workspace,
        [Description("eq")]
        Equipment,
        [Description("eqtp")]
        EquipmentType,
        [Description("ly")]
        Layout,
        [Description("eqca")]
        EquipmentIntervention,
        [Description("lang")]
        DataLanguage,
        [Description("culture")]
        ApplicationCulture,
        [Description("fr")]
        Frame,
        [Description("sp")]
        Specification,
        [Description("ma")]
        Material,
        [Description("spii")]
        SpecificationInfoField,
        [Description("spic")]
        SpecificationInfoCard,
        /// <summary>
        /// The code equals LayoutType.BomHeader's code, so the two enums share it.
        /// </summary>
        [Description("bomheader")]
        BillOfMaterialHeader,
        [Description("bomitem")]
        BillOfMaterialItem,
        [Description("en")]
        Enquiry,
        [Description("cp")]
        Component,
        [Description("spcp")]
        SpecificationComponent,
        [Description("fmcp")]
        FormulationComponent,
        [Description("fmrcp")]
        FormulationRolledupComponent,
        [Description("al")]
        Allergen,
        [Description("sy")]
        Synonym,
        [Description("reg")]
        Regulation,
        [Description("fmmat")]
        FmMaterial,
        [Description("is")]
        InfoProfileWithSpecObjects,
        [Description("enic")]
        EnquiryInfoCard,
        [Description("enii")]
        EnquiryInfoField,
        [Description("lotp")]
        LocationType,
        [Description("sptp")]
        SpecificationType,
        [Description("rtcl")]
        RequestTemplateClass,
        [Description("co")]
        Contact,
        [Description("coimg")]
        ContactImage,
        [Description("pc")]
        Price,
        [Description("cm")]
        Competence,
        [Description("ss")]
        Status,
        [Description("scht")]
        SchedulerTemplate,
        [Description("et")]
        EventTemplate,
        [Description("sch")]
        Scheduler,
        [Description("wf")]
        Workflow,
        [Description("wftp")]
        WorkflowTemplate,
        [Description("wsdt")]
        WorksheetDetails,
        [Description("wfic")]
        WorkflowInfoCard,
        [Description("wfii")]
        WorkflowInfoField,
        [Description("schev")]
        SchedulerEvent,
        [Description("schevic")]
        SchedulerEventInfoCard,
        [Description("schevii")]
        SchedulerEventInfoField,
        [Description("ir")]
        InfoProfileWithSpecRequestObjects,
        [Description("lctr")]
        StatusTransition,
        [Description("fmmatcpa")]
        FormulationCalculatedParameter,
        [Description("fmfav")]
        FormulationFavorite,
        [Description("fmmatpc")]
        FormulationPrice,
        [Description("fmmatau")]
        FormulationAttribute,
        [Description("fmmatpa")]
        FormulationParameter,
        [Description("fmlyd")]
        FormulationLayoutDetail,
        /// <summary>
        /// Unlike the short codes, this description is the full member name.
        /// </summary>
        [Description("WorkflowInfoCardCreated")]
        WorkflowInfoCardCreated,
        [Description("gr")]
        ComponentGroup,
        [Description("fn")]
        ComponentFunction,
        [Description("pl")]
        Plate,
        [Description("plic")]
        PlateInfoCard,
        [Description("plii")]
        PlateInfoField,
        [Description("plt")]
        PlateType,
        [Description("plau")]
        PlateAttribute,
        /// <summary>
        /// Code for the lifecycle-type object; do not confuse it with the LifeCycleType enum's
        /// member codes.
        /// </summary>
        [Description("lctype")]
        LifeCycleType,
        /// <summary>
        /// "plwell" is also LayoutType.PlateWell's code.
        /// </summary>
        [Description("plwell")]
        PlateWell,
        [Description("rqpl")]
        RequestPlate,
        [Description("wlt")]
        WellType,
        [Description("spau")]
        SpecificationAttribute,
        [Description("unit")]
        Unit,
        [Description("pcau")]
        PriceAttribute,
        [Description("dcau")]
        DocumentAttribute,
        [Description("re")]
        Requirements,
        /// <summary>
        /// SchedulerHeader: the same value as Scheduler.
        /// </summary>
        [Description("sch")]
        SchedulerHeader = Scheduler,
        /// <summary>
        /// SchedulerEventHeader: the same value as SchedulerEvent.
        /// </summary>
        [Description("schev")]
        SchedulerEventHeader = SchedulerEvent,
        /// <summary>
        /// SchedulerTemplateHeader: the same value as SchedulerTemplate.
        /// </summary>
        [Description("scht")]
        SchedulerTemplateHeader = SchedulerTemplate,
        /// <summary>
        /// ParameterDefinitionHeader: the same value as ParameterDefinition.
        /// </summary>
        [Description("pr")]
        ParameterDefinitionHeader = ParameterDefinition,
        /// <summary>
        /// TaskDefinitionHeader: the same value as Task.
        /// </summary>
        [Description("tk")]
        TaskDefinitionHeader = Task,
        /// <summary>
        /// LayoutHeader: the same value as Layout.
        /// </summary>
        [Description("ly")]
        LayoutHeader = Layout,
        /// <summary>
        /// BomItemHeader: the same value as BillOfMaterialItem.
        /// </summary>
        [Description("bomitem")]
        BomItemHeader = BillOfMaterialItem,
        /// <summary>
        /// ComponentFunctions: the same value as ComponentFunction.
        /// </summary>
        [Description("fn")]
        ComponentFunctions = ComponentFunction,
        /// <summary>
        /// ComponentGroups: the same value as ComponentGroup.
        /// </summary>
        [Description("gr")]
        ComponentGroups = ComponentGroup,
        /// <summary>
        /// ICOOB: the same value as Component.
        /// </summary>
        [Description("cp")]
        ICOOB = Component,
        /// <summary>
        /// Product: the same value as Material.
        /// </summary>
        [Description("ma")]
        Product = Material,
        /// <summary>
        /// FormulationMaterial: the same value as FmMaterial.
        /// </summary>
        [Description("fmmat")]
        FormulationMaterial = FmMaterial,
        /// <summary>
        /// FormulationBuilderComponentLine: the same value as FormulationComponent.
        /// </summary>
        [Description("fmcp")]
        FormulationBuilderComponentLine = FormulationComponent,
        /// <summary>
        /// FormulationBuilderRolledUpComponentLine: the same value as FormulationRolledupComponent.
        /// </summary>
        [Description("fmrcp")]
        FormulationBuilderRolledUpComponentLine = FormulationRolledupComponent,
        /// <summary>
        /// SCC_Enquiry: the same value as Enquiry.
        /// </summary>
        [Description("en")]
        SCC_Enquiry = Enquiry,
        /// <summary>
        /// USR: the same value as User.
        /// </summary>
        [Description("us")]
        USR = User,
        /// <summary>
        /// TestMethod: the same value as MethodDefinition.
        /// </summary>
        [Description("mt")]
        TestMethod = MethodDefinition,
        /// <summary>
        /// ParameterProfileTemplates: the same value as ParameterProfile.
        /// </summary>
        [Description("pp")]
        ParameterProfileTemplates = ParameterProfile,
        /// <summary>
        /// RequestClassHierarchy: the same value as RequestTemplateClass.
        /// </summary>
        [Description("rtcl")]
        RequestClassHierarchy = RequestTemplateClass,
        /// <summary>
        /// RequestHeader: the same value as Request.
        /// </summary>
        [Description("rq")]
        RequestHeader = Request,
        /// <summary>
        /// BomItemProperty: the same value as BillOfMaterialItem (the owner of a bom item's attributes).
        /// </summary>
        [Description("bomitem")]
        BomItemProperty = BillOfMaterialItem,
        /// <summary>
        /// The object a layout or filter itself belongs to; not stored.
        /// </summary>
        Self = Requirements + 1,
        /// <summary>
        /// A result cell of the result validation grid; not stored.
        /// </summary>
        Result = Requirements + 2,

        // Object types the business layer (016) names that have no stored code here; numbered after Result, so no stored number moves.
        /// <summary>
        /// Alwp
        /// </summary>
        Alwp,
        /// <summary>
        /// Area
        /// </summary>
        Area,
        /// <summary>
        /// Attribute Definition
        /// </summary>
        AttributeDefinition,
        /// <summary>
        /// Attribute Definition Method
        /// </summary>
        AttributeDefinitionMethod,
        /// <summary>
        /// C RQ
        /// </summary>
        c_RQ,
        /// <summary>
        /// C RT
        /// </summary>
        c_RT,
        /// <summary>
        /// Event Part
        /// </summary>
        EventPart,
        /// <summary>
        /// Fake
        /// </summary>
        Fake,
        /// <summary>
        /// Info Profile BOM
        /// </summary>
        InfoProfileBOM,
        /// <summary>
        /// Info Profile Specification
        /// </summary>
        InfoProfileSpecification,
        /// <summary>
        /// Info Template
        /// </summary>
        InfoTemplate,
        /// <summary>
        /// Instr Config
        /// </summary>
        InstrConfig,
        /// <summary>
        /// Instrument
        /// </summary>
        Instrument,
        /// <summary>
        /// Internal Storage Document
        /// </summary>
        InternalStorageDocument,
        /// <summary>
        /// Item
        /// </summary>
        Item,
        /// <summary>
        /// Material Requirement
        /// </summary>
        MATERIAL_REQUIREMENT,
        /// <summary>
        /// Method Definition Property
        /// </summary>
        MethodDefinitionProperty,
        /// <summary>
        /// Method Property
        /// </summary>
        MethodProperty,
        /// <summary>
        /// Object Field Data
        /// </summary>
        ObjectFieldData,
        /// <summary>
        /// Objects
        /// </summary>
        Objects,
        /// <summary>
        /// Plant
        /// </summary>
        Plant,
        /// <summary>
        /// Plate Method Cell
        /// </summary>
        PlateMethodCell,
        /// <summary>
        /// Plate Type Life Cycle
        /// </summary>
        PlateTypeLifeCycle,
        /// <summary>
        /// Request Responses
        /// </summary>
        RequestResponses,
        /// <summary>
        /// Request Schedule
        /// </summary>
        RequestSchedule,
        /// <summary>
        /// Request Type
        /// </summary>
        RequestType,
        /// <summary>
        /// Rnd Request Request
        /// </summary>
        RndRequestRequest,
        /// <summary>
        /// Rn D Rnd Rq Sc
        /// </summary>
        RnDRndRqSc,
        /// <summary>
        /// Rndv scwell
        /// </summary>
        rndv_scwell,
        /// <summary>
        /// Rndv sm
        /// </summary>
        rndv_sm,
        /// <summary>
        /// Rndv smpr
        /// </summary>
        rndv_smpr,
        /// <summary>
        /// Rndv vp
        /// </summary>
        rndv_vp,
        /// <summary>
        /// Rndv wofv
        /// </summary>
        rndv_wofv,
        /// <summary>
        /// Sample Comment
        /// </summary>
        SampleComment,
        /// <summary>
        /// Sample Subtype
        /// </summary>
        SampleSubtype,
        /// <summary>
        /// Sample Sheet
        /// </summary>
        SAMPLE_SHEET,
        /// <summary>
        /// Sampling
        /// </summary>
        Sampling,
        /// <summary>
        /// Schedule
        /// </summary>
        Schedule,
        /// <summary>
        /// So
        /// </summary>
        So,
        /// <summary>
        /// Standard Info Profile
        /// </summary>
        StandardInfoProfile,
        /// <summary>
        /// Sto
        /// </summary>
        Sto,
        /// <summary>
        /// Sub Sample
        /// </summary>
        SubSample,
        /// <summary>
        /// Subsampling
        /// </summary>
        Subsampling,
        /// <summary>
        /// Substance
        /// </summary>
        Substance,
        /// <summary>
        /// Tplan
        /// </summary>
        TPLAN,
        /// <summary>
        /// Version
        /// </summary>
        Version,
        /// <summary>
        /// Version Part
        /// </summary>
        VersionPart,
        /// <summary>
        /// Version Request
        /// </summary>
        VersionRequest,
        /// <summary>
        /// Vu So
        /// </summary>
        vuSo,
        /// <summary>
        /// Vu Sto
        /// </summary>
        vuSto,
        /// <summary>
        /// Workfloworrarea
        /// </summary>
        Workfloworrarea,
        /// <summary>
        /// Worksheet Cell
        /// </summary>
        WorksheetCell,
        /// <summary>
        /// Work List
        /// </summary>
        WORK_LIST,
        /// <summary>
        /// Integrated software assigned to a request (014's request operations).
        /// </summary>
        IntegratedSoftware,

        // Associations glossary synchronisation (019) names in its messages; not stored.
        /// <summary>
        /// A spreadsheet definition (method cell or info field spreadsheet)
        /// </summary>
        SpreadSheet,
        /// <summary>
        /// The spreadsheet of an info field in an info profile
        /// </summary>
        RndvIpIeTable,

        // The object types 019's SyncObjectDTOComparer ranks that this product stores under no code.
        Country,
        CustomerDefinedLink,
        MaterialSpec,
        MaterialSpecSubstance,
        SpecVersion,
        DnTaskTemplate,
        DnProject,
        DnMilestone,
        DnkdWorkflow,
        DnWorkflowTaskNode,
        Formula,
        DnReportTemplate,
        DnTaskReport,
        Resource,
        DocumentTemplate,
        DocumentInstance,
        Portfolio,
        RefDoc,
        ReferenceSpec,
        ExtensionDn,
        ExtensionLn,
        UsersGroup,
        Constant,
        FormulationBuilder,
        TS,
        TSD,
        FolderUserAttribute,
        SpecificationUserAttribute
    }

}
