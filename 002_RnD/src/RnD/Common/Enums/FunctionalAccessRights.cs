namespace RnD.Common.Enums
{
    /// <summary>
    /// Holds the access-right enums; each member name is the text looked up, so renaming a member
    /// changes which stored right it matches.
    /// </summary>
    public static class FunctionalAccessRights
    {
        /// <summary>
        /// Feature areas that rights are grouped under; members are in alphabetical order, so their
        /// implicit numeric values shift whenever one is inserted.
        /// </summary>
        public enum FEATURE
        {
            Charts,
            CmMgt,
            CoMgt,
            Config,
            ContextualCommandBar,
            DcMgt,
            EqMgt,
            FmMgt,
            GlossarySync,
            Homepage,
            InfoCardMgt,
            LcMgt,
            LyMgt,
            MaterialMgt,
            Miscellaneous,
            PcMgt,
            PersTaskMgt,
            PlMgt,
            RqMgt,
            SchMgt,
            ScMgt,
            SpecMgt,
            UsMgt,
            WfMgt,
            WpMgt,
            WsMgt,
            // The rights the integration web service (013, 014) checks, under the codes it names.
            ADDDOC,
            COCF,
            Change,
            CommodityGroupMatrix,
            CompanyContacts,
            ConfigureConfigurationModules,
            DOCUMENTS,
            Equipment,
            Firm,
            INTEGRATION,
            ListofValues,
            MDETezDaDe,
            MassTab,
            Material,
            PA_DATA,
            ParameterDefinition,
            PartList,
            REQUEST,
            REQUESTFULFILLMENT,
            RND_MATERIAL,
            Request,
            SPEC,
            SPECIFICATION,
            Sample,
            SampleManagement,
            Schematic,
            SetupView,
            Specification,
            Spend,
            Workflow,
            Workspace,
            ICID_REGULATION,
            PROJECTSPREADSHEET,

            // Rights the business layer (016) checks, under the codes it names.
            /// <summary>
            /// Admin Area Auth Compsmgt REP Evis Auth Comp
            /// </summary>
            ADMIN_AREA_AUTH_COMPSMGT_REP_EVIS_AUTH_COMP,
            /// <summary>
            /// Dialogs
            /// </summary>
            Dialogs,
            /// <summary>
            /// Edit
            /// </summary>
            Edit,
            /// <summary>
            /// Fear Create
            /// </summary>
            FEAR_CREATE,
            /// <summary>
            /// Fear Update
            /// </summary>
            FEAR_UPDATE,
            /// <summary>
            /// Life Cycles
            /// </summary>
            LIFE_CYCLES,
            /// <summary>
            /// REQ Type
            /// </summary>
            REQ_TYPE,
            /// <summary>
            /// Specification Watch In Calculations Modification
            /// </summary>
            SpecificationWatchInCalculationsModification,
            /// <summary>
            /// Status
            /// </summary>
            STATUS,
            /// <summary>
            /// TAB Statuses
            /// </summary>
            TAB_STATUSES,
            /// <summary>
            /// Task Management
            /// </summary>
            TaskManagement,
            // Rights the specifications (020) check, under the codes they name.
            /// <summary>
            /// Specification functional access
            /// </summary>
            spFunctionalAccess
        }


        /// <summary>
        /// Application areas a right belongs to; numeric values follow declaration order, starting
        /// at zero.
        /// </summary>
        public enum APPLIC
        {
            Formulation,
            General,
            Quality,
            Specification,
            // The rights the integration web service (013, 014) checks, under the codes it names.
            DESIGNASSISTANT,
            DIRECTDATAENTRY,
            ENTERPRISE,
            GenericIntegration,
            Lims,
            MATERIALS,
            PA,
            QLARISSA,
            RALSATO,
            RND,
            R_LIBR,
            R_SCHC,
            RecipeDevelopment,
            SampleDevelopment,
            ICID_REGULATORY,
            PROJECTSPREADSHEET,

            // Rights the business layer (016) checks, under the codes it names.
            /// <summary>
            /// Admin Area Auth Compsmgt REP
            /// </summary>
            ADMIN_AREA_AUTH_COMPSMGT_REP,
            /// <summary>
            /// Archive
            /// </summary>
            ARCHIVE,
            /// <summary>
            /// Checklist
            /// </summary>
            CHECKLIST,
            /// <summary>
            /// Configuration
            /// </summary>
            Configuration,
            /// <summary>
            /// Feappl Task Manager
            /// </summary>
            FEAPPL_TASK_MANAGER,
            /// <summary>
            /// Generic Task
            /// </summary>
            GENERIC_TASK,
            /// <summary>
            /// GUI
            /// </summary>
            GUI,
            /// <summary>
            /// Life Cycle
            /// </summary>
            LIFE_CYCLE,
            /// <summary>
            /// Rnddatatool
            /// </summary>
            RNDDATATOOL,
            /// <summary>
            /// Suite
            /// </summary>
            Suite,
            /// <summary>
            /// Specifications (020's specification administration rights)
            /// </summary>
            Specifications
        }


        /// <summary>
        /// Individual actions that can be granted or denied; matched by name, so members must keep
        /// their exact spelling and case.
        /// </summary>
        public enum TOPIC
        {
            AddInfoCards,
            AssignRemoveObj,
            AssignRemoveSpec,
            AuNew,
            AuNewVersion,
            AuSave,
            BtnEnabled,
            CCBMenu,
            ChangeLy,
            ChOpen,
            ChSave,
            CmCreate,
            CmSave,
            CoMgt,
            CoNew,
            Config,
            CoSave,
            CoView,
            CyNew,
            CyNewVersion,
            CySave,
            DataSyncOnline,
            DcDelete,
            DcNew,
            DcOpen,
            DeleteProtAttributes,
            DetailedView,
            DwnLoadLog,
            EditInfoCard,
            EqNew,
            EqOpen,
            EqSave,
            EqTpNew,
            EqTpSave,
            EtNew,
            EtNewVersion,
            EtSave,
            EvEdit,
            FmAddMatData,
            FmAddRmvComp,
            FmAddRmvMat,
            FmConfigColumn,
            FmEdit,
            FmMaterialSorting,
            FmOpen,
            FmRmvMatData,
            FrNew,
            FrNewVersion,
            FrSave,
            HpConfig,
            HpEdit,
            IeNew,
            IeNewVersion,
            IeSave,
            IpNew,
            IpNewVersion,
            IpSave,
            JsDebug,
            LcNew,
            LcNewVersion,
            LcOpen,
            LcSave,
            MaterialCreate,
            MaterialOpen,
            MaterialSave,
            MaterialStatusChange,
            MtCmAssign,
            MtNew,
            MtNewVersion,
            MtSave,
            PcManage,
            PersTaskEdit,
            PlNew,
            PlOpen,
            PlPltNew,
            PlSave,
            PltNew,
            PltNewVersion,
            PltSave,
            PpNew,
            PpNewVersion,
            PpSave,
            PrNew,
            PrNewVersion,
            PrSave,
            RemoveInfoCards,
            ResultValidation,
            RqNew,
            RqOpen,
            RqSave,
            RqSavePivotTable,
            RtNew,
            RtNewVersion,
            RtSave,
            ScAssign,
            ScAssignTestPlan,
            ScAtpViewMt,
            ScCopy,
            SchEvDelete,
            SchNew,
            SchOpen,
            SchSave,
            SchtNew,
            SchtNewVersion,
            SchtSave,
            ScMeReanalyze,
            ScNew,
            ScOpen,
            ScPaReanalyze,
            ScPaSpecEditable,
            ScPgReanalyze,
            ScSave,
            ScStNew,
            SpCompNew,
            SpCompNewVersion,
            SpCompSave,
            SpecApprove,
            SpecCopy,
            SpecCreate,
            SpecDelete,
            SpecEdit,
            SpecLCEdit,
            SpecNewVersion,
            SpecOpen,
            SpecSave,
            SpecSTypeEdit,
            StNew,
            StNewVersion,
            StSave,
            TkNew,
            TkNewVersion,
            TkSave,
            TrAccess,
            TrSave,
            UpNew,
            UpSave,
            UpView,
            UsCmAssign,
            UsMgt,
            UsNew,
            UsSave,
            UsView,
            WellTypeNew,
            WellTypeSave,
            WfOpen,
            WpDel,
            WpNew,
            WpSave,
            WsEditor,
            WsNew,
            WsOpen,
            WsSave,
            WtNew,
            WtNewVersion,
            WtSave,
            WtScAssign,
            // The rights the integration web service (013, 014) checks, under the codes it names.
            ADDDOC,
            ADDDOCUPL,
            ASSIGN_OBJECT_TO_REQUEST,
            CHANGE_STATUS,
            COPY_SPECIFICATION,
            CREATE_NEW_VERSION,
            CREATE_REQUEST,
            CREATE_SPECIFICATION,
            Change,
            Company_Contact,
            ConfigureConfigurationModules,
            CreateEditCManageD,
            CreateSample,
            Dropbox_Addexistingdocument,
            Dropbox_Documents,
            EDIT,
            EquipmentDefinitionsGeneralMapping,
            Firm,
            GET_NEXT_AVAILABLE_STATUSES,
            GetSampleStatuses,
            INFOCARD,
            INITIALIZE_FORMUALTION,
            ListofValuesIUD,
            MIDDLEWARE,
            MaterialDefinitionsRW,
            Module_ASPDATGILDEF_RALSATO_UpdateCell,
            PA_ADD_DATA,
            PA_EDIT_DATA,
            ParameterDefinitionLists,
            PartListRW,
            PriceRW,
            REQUEST,
            RND_MATERIAL_CREATING,
            RND_MATERIAL_EDITING,
            RequestRW,
            SampleDevelopment_SampleManagement,
            SampleDevelopment_SampleManagement_Sub,
            SampleParameter,
            SampleStatus,
            Schematic,
            SpecificationGeneralData,
            SpendRW,
            UPDATE_REQUEST,
            UPDATE_SPECIFICATION,
            UpdateSample,
            UserGroupReadOnly,
            UserProfileReadOnly,
            VIEW,
            WEB,
            Workflow,
            WorkspaceRW,
            ICID_REGULATORY_REGULATIONS,
            ICID_REGULATORY_SYNONYMS,
            PROJECTSPREADSHEET,

            // Rights the business layer (016) checks, under the codes it names.
            /// <summary>
            /// Admin Area Auth Compsmgt REP Auth Comp
            /// </summary>
            ADMIN_AREA_AUTH_COMPSMGT_REP_AUTH_COMP,
            /// <summary>
            /// Edit Allowed
            /// </summary>
            EDIT_ALLOWED,
            /// <summary>
            /// Lifecycle
            /// </summary>
            LIFECYCLE,
            /// <summary>
            /// Mt
            /// </summary>
            Mt,
            /// <summary>
            /// REQ Type
            /// </summary>
            REQ_TYPE,
            /// <summary>
            /// Taskmgmt Quality Tab
            /// </summary>
            Taskmgmt_QualityTab,
            /// <summary>
            /// Test Plan
            /// </summary>
            TestPlan,
            /// <summary>
            /// Topic Document
            /// </summary>
            TOPIC_DOCUMENT,
            /// <summary>
            /// Topic Personal
            /// </summary>
            TOPIC_PERSONAL,
            /// <summary>
            /// Topic Task
            /// </summary>
            TOPIC_TASK,
            /// <summary>
            /// Change a specification's life cycle
            /// </summary>
            cmChangeLifeCycle,
            /// <summary>
            /// Change a specification's type
            /// </summary>
            spEnableChangeSpecType
        }

        /// <summary>The project spreadsheet and regulatory rights, as the integration web service (013) names them.</summary>
        public const APPLIC APPLIC_PROJECTSPREADSHEET = APPLIC.PROJECTSPREADSHEET;
        public const FEATURE FEATURE_PROJECTSPREADSHEET = FEATURE.PROJECTSPREADSHEET;
        public const TOPIC TOPIC_PROJECTSPREADSHEET = TOPIC.PROJECTSPREADSHEET;
        public const APPLIC APPLIC_ICID_REGULATORY = APPLIC.ICID_REGULATORY;
        public const FEATURE FEATURE_ICID_REGULATION = FEATURE.ICID_REGULATION;
        public const TOPIC TOPIC_ICID_REGULATORY_REGULATIONS = TOPIC.ICID_REGULATORY_REGULATIONS;
        public const TOPIC TOPIC_ICID_REGULATORY_SYNONYMS = TOPIC.ICID_REGULATORY_SYNONYMS;
    }





}
