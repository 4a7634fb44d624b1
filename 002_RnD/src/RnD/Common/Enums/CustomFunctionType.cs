using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// The CustomFunctionTypes available defines all the possible types of a Custom Function
    /// </summary>
    public enum CustomFunctionType
    {
        /// <summary>
        /// Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,

        /// <summary>
        /// Parameter Profile Key Filtering
        /// When a type of sample is scheduled to be analyzed, the scheduler 
        /// consults the lists of parameters and methods as defined by the 
        /// type of sample to filter out those parameters (methods) that are 
        /// either not defined, or defined with a key that does not match 
        /// the item property value.
        /// </summary>
        [Description("PpKeyFiltering")]
        ParameterProfileKeyFiltering = 1,

        /// <summary>
        /// Request Template: Request Template Assignment Frequency
        /// Determines whether specified Request Template can be assigned to a Request.
        /// </summary>
        [Description("RtRtAssignmnetFrequency")]
        RequestTemplateRequestTemplateAssignmentFrequency = 2,

        /// <summary>
        /// Request Template: Info Profile Assignment Frequency
        /// Determines whether specified Info Profile can be assigned to a Request.
        /// </summary>
        [Description("RtIpAssignmnetFrequency")]
        RequestTemplateInfoProfileAssignmentFrequency = 3,

        /// <summary>
        /// Request Template: Sample Type Assignment Frequency
        /// Determines whether specified Sample Type can be assigned to a Request.
        /// </summary>
        [Description("RtStAssignmnetFrequency")]
        RequestTemplateSampleTypeAssignmentFrequency = 4,

        /// <summary>
        /// Sample Type: Info Profile Assignment Frequency
        /// Determines whether specified Info Profile can be assigned to a Sample Type.
        /// </summary>
        [Description("StIpAssignmnetFrequency")]
        SampleTypeInfoProfileAssignmentFrequency = 5,

        /// <summary>
        /// Sample Type: Parameter Profile Assignment Frequency
        /// Determines whether a Parameter profile can be assigned to a Sample Type.
        /// </summary>
        [Description("StPpAssignmnetFrequency")]
        SampleTypeParameterProfileAssignmentFrequency = 6,

        /// <summary>
        /// Parameter Profile: Parameter Definition Assignment Frequency
        /// Determines whether a Parameter Definition can be assigned to Parameter Profile.
        ///</summary>
        [Description("PpPrAssignmnetFrequency")]
        ParameterProfileParameterDefinitionAssignmentFrequency = 7,

        /// <summary>
        /// Parameter Definition: Method Definition Assignment Frequency
        /// Determines whether a Method Definition can be assigned to Parameter Definition.
        /// </summary>
        [Description("PrMtAssignmnetFrequency")]
        ParameterDefinitionMethodDefinitionAssignmentFrequency = 8,

        /// <summary>
        /// Equipment Intervention Assignment Frequency
        /// Determines whether an Equipment Intervention can be assigned to the object.
        /// </summary>
        [Description("EqIntervAssignmentFrequency")]
        EquipmentInterventionAssignmentFrequency = 9,

        /// <summary>
        /// Custom Action
        /// A procedure action to be taken in the procedure.
        /// </summary>
        [Description("CustomAction")]
        CustomAction = 10,

        /// <summary>
        /// Calculation Function
        /// A mathematical function that calculates a value.
        /// </summary>
        [Description("CalculationFunction")]
        CalculationFunction = 11,

        /// <summary>
        /// Parameter calculation
        /// A script that is used to calculate a parameter value.
        /// </summary>
        [Description("PaCalculation")]
        ParameterCalculation = 12,

        /// <summary>
        /// Custom Condition
        /// A procedure condition check.
        /// </summary>
        [Description("CustomCondition")]
        CustomCondition = 13,

        /// <summary>
        /// Custom Report
        /// A script that is executed at the time to report printout.
        /// </summary>
        [Description("CustomReport")]
        CustomReport = 14,

        /// <summary>
        /// Custom Uniconnect Parser
        /// A script that is used to parse incoming measurements.
        /// </summary>
        [Description("CustomUniconnectParser")]
        CustomUniconnectParser = 15,

        /// <summary>
        /// Access Right
        /// A script that is used to calculate access rights during the authorisation process
        /// </summary>
        [Description("AcFunction")]
        AccessRightFunction = 16,

        /// <summary>
        /// Custom Validation
        /// A script that is called to give a custom validation on a parameter.
        /// </summary>
        [Description("ValidationFunction")]
        CustomValidation = 17,

        /// <summary>
        /// Custom validation for info fields
        /// A script that handles custom validations on info fields and is executed when transitioning an object.
        /// </summary>
        [Description("InfoFieldValidation")]
        InfoFieldCustomValidation = 18,

        /// <summary>
        /// Generic
        /// A script that can be executed using a client Http Request   
        /// </summary>
        [Description("Generic")]
        Generic = 19,

        /// <summary>
        /// Code Mask
        /// </summary>
        [Description("CodeMask")]
        CodeMask = 20,

        /// <summary>
        /// Request Code Mask
        /// </summary>
        [Description("RequestCodeMask")]
        RequestCodeMask = 21,

        /// <summary>
        /// Sample Code Mask
        /// </summary>
        [Description("SampleCodeMask")]
        SampleCodeMask = 22,

        /// <summary>
        /// Request Child Code Mask
        /// </summary>
        [Description("RequestChildCodeMask")]
        RequestChildCodeMask = 23,

        /// <summary>
        /// Sample Child Code Mask
        /// </summary>
        [Description("SampleChildCodeMask")]
        SampleChildCodeMask = 24,

        /// <summary>
        /// Chart Code Mask
        /// </summary>
        [Description("ChartCodeMask")]
        ChartCodeMask = 25,

        /// <summary>
        /// Object Planner
        /// </summary>
        [Description("ObjectPlanner")]
        ObjectPlanner = 26,

        /// <summary>
        /// GetWorksheetsForMethod
        /// </summary>
        [Description("GetWorksheetsForMethod")]
        GetWorksheetsForMethod = 27,

        /// <summary>
        /// Info Field Post Edit Action
        /// </summary>
        [Description("PostInfoFiledEditAction")]
        PostInfoFieldEditAction = 28,

        /// <summary>
        /// Chart Visualization
        /// </summary>
        [Description("ChartVisualization")]
        ChartVisualization = 29,

        /// <summary>
        /// Chart Merge Visualization
        /// </summary>
        [Description("ChartMergeVisualization")]
        ChartMergeVisualization = 30,

        /// <summary>
        /// Chart Datapoint Assignment
        /// </summary>
        [Description("ChartDatapointAssignment")]
        ChartDatapointAssignment = 31,

        /// <summary>
        /// Chart Validation
        /// </summary>
        [Description("ChartValidation")]
        ChartValidation = 32,

        /// <summary>
        /// Chart Sqc Value Initializer
        /// It is used to initialize the Chart Sqc Values
        /// </summary>
        [Description("ChartSqcValueInitializer")]
        ChartSqcValueInitializer = 33,

        /// <summary>
        /// Timed event scheduler
        /// </summary>
        [Description("TimeBasedEventScheduler")]
        TimeBasedEventScheduler = 34,

        /// <summary>
        /// Access Rights Manager
        /// </summary>
        [Description("AccessRightsManager")]
        AccessRightsManager = 35,

        /// <summary>
        /// Info Field Calculation Function
        /// </summary>
        [Description("InfoFieldCalculationFunction")]
        InfoFieldCalculationFunction = 36,

        /// <summary>
        /// Fwb Calculation Function
        /// Note: No implementation exists as of yet for this type.
        /// </summary>
        [Description("FwbCalculationFunction")]
        FwbCalculationFunction = 37,

        /// <summary>
        /// FwbLoadDefaultSolverSettingsHandler
        /// Note: No implementation exists as of yet for this type.
        /// </summary>
        [Description("FwbLoadDefaultSolverSettingsHandler")]
        FwbLoadDefaultSolverSettingsHandler = 38,
        
        /// <summary>
        /// Integration
        /// </summary>
        [Description("Integration")]
        Integration = 39,

        /// <summary>
        /// Button Action Function
        /// </summary>
        [Description("ButtonActionFunction")]
        ButtonActionFunction = 40,

        /// <summary>
        /// Result validation data population
        /// </summary>
        [Description("ResultValidationDataPopulation")]
        ResultValidationDataPopulation = 41,

        /// <summary>
        /// ResultValidationParameterFilterAndDesign
        /// Note: No implementation exists as of yet for this type.
        /// </summary>
        [Description("ResultValidationParameterFilterAndDesign")]
        ResultValidationParameterFilterAndDesign = 42,

        /// <summary>
        /// Fwb Save To Specification Handler
        /// </summary>
        [Description("FwbSaveToSpecificationHandler")]
        FwbSaveToSpecificationHandler = 43,

        /// <summary>
        /// Assigns test plan to Evenet
        /// </summary>
        [Description("TestPlanAssignment")]
        TestPlanAssignment = 44,

        /// <summary>
        /// A functional script that validates parameter profile grid
        /// </summary>
        [Description("ParameterProfileGridValidation")]
        ParameterProfileGridValidation = 45,

        /// <summary>
        /// Describes the a code mask, specific for specification module
        /// </summary>
        [Description("SpecificationCodeMask")]
        SpecificationCodeMask = 46,

        /// <summary>
        /// The custom function that initialize the plant on default plant attribute for specification
        /// </summary>
        [Description("SpecificationPlantInitializer")]
        SpecificationPlantInitializer = 47,

        /// <summary>
        /// Describes a worksheet code mask (maps to CodeMaskScriptHandler.cs)
        /// </summary>
        [Description("WorksheetCodeMask")]
        WorksheetCodeMask = 48,

        /// <summary>
        /// A functional script that validates component list
        /// </summary>
        [Description("ComponentListValidation")]
        ComponentListValidation = 49,

        /// <summary>
        /// A functional script that validates Bill of Material
        /// </summary>
        [Description("BillOfMaterialValidation")]
        BillOfMaterialValidation = 50,

        /// <summary>
        /// A functional script that handles the 'Post Edit' event of the Component List.
        /// </summary>
        [Description("PostComponentListEditAction")]
        PostComponentListEditAction = 51,

        /// <summary>
        /// Describes a plate code mask (maps to CodeMaskScriptHandler.cs)
        /// </summary>
        [Description("PlateCodeMask")]
        PlateCodeMask = 52,
        /// <summary>
        /// A script that describes the plates summary table columns
        /// </summary>
        [Description("PlateHeader")]
        PlateHeader = 53,

        /// <summary>
        /// A script that describes the the pattern used to place the subsamples in a plate
        /// </summary>
        [Description("FillingPattern")]
        FillingPattern = 54,


        /// <summary>
        /// A script that calculates the date planed for scheduled equipment interventions
        /// </summary>
        [Description("CustomInterventionFrequency")]
        CustomInterventionFrequency = 55,

        /// <summary>
        /// A functional script that handles the 'Post Edit' event of the Bill Of Material.
        /// </summary>
        [Description("PostBomEditAction")]
        PostBomEditAction = 56,

        /// <summary>
        /// A functional script that handles the post edit action for the Parameter Profile Grid Setup editor.
        /// </summary>
        [Description("PostPPSGEditAction")]
        PostPPSGEditAction = 57,

        /// <summary>
        /// A functional script that filters workspaces.
        /// </summary>
        [Description("WorkspacesForFiltering")]
        WorkspacesForFiltering = 58,

        /// <summary>
        /// The custom function for CDUG component group operations
        /// </summary>
        [Description("ComponentDeclarationGroupOperations")]
        ComponentDeclarationGroupOperations = 59,

        /// <summary>
        /// Gets or sets the type of the custom function that generates the component label
        /// </summary>
        [Description("CustomComponentLabelGenerator")]
        CustomComponentLabelGenerator = 60,

        /// <summary>
        /// A custom action that handles the event of any object type
        /// </summary>
        [Description("UniversalCustomAction")]
        UniversalCustomAction = 61
    }
}
