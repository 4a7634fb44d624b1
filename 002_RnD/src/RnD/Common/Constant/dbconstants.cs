using System.CodeDom.Compiler;

namespace RnD.Common.Constant
{
    /// <summary>
    /// Represent constants which directly affect DbAPI assenbly.
    /// It has to refleced in clients of DbAPI as a separate copy.
    /// E.g. In test of DbAPI in DAOTest.cs and in any other place in the code.
    /// </summary>
    [GeneratedCode("DbAPI", "v1.0")]
    public class DBConstants
    {
        /// <summary>
        /// Do not perform DF after reception
        /// </summary>
        public const string NO_FREQ_FILTERING = "0";

        /// <summary>
        /// Requests to perform DF after reception
        /// </summary>
        public const bool PERFORM_FREQ_FILTERING = true;

        /// <summary>
        /// Alarms not handled
        /// </summary>
        public const string ALARMS_NOT_HANDLED = "0";

        /// <summary>
        /// Alarms partially handled
        /// </summary>
        public const string ALARMS_PARTIALLY_HANDLED = "1";

        /// <summary>
        /// Alarms already handled
        /// </summary>
        public const string ALARMS_ALREADY_HANDLED = "2";

        /// <summary>
        /// QC Status - Normal operation
        /// </summary>
        public const string NORMAL_OPERATION = "0";

        /// <summary>
        /// QC Status - In Warning period
        /// </summary>
        public const string IN_WARNING_PERIOD = "1";

        /// <summary>
        /// QC Status - In Grace period
        /// </summary>
        public const string IN_GRACE_PERIOD = "2";

        /// <summary>
        /// QC Status - To calibrate
        /// </summary>
        public const string TO_CALIBRATE = "3";

        /// <summary>
        /// QC Status - Out of Calibration (calibration not possible)
        /// </summary>
        public const string OUT_OF_CALIBRATION = "4";

        /// <summary>
        /// Exceeded out 3s (3.291sd)
        /// </summary>
        public const int EXCEEDED_OUT_3S = 1;

        /// <summary>
        /// Exceeded out 2s (2.576sd)
        /// </summary>
        public const int EXCEEDED_OUT_2S = 2;

        /// <summary>
        /// Exceeded above avg
        /// </summary>
        public const int EXCEEDED_ABOVE_AVG = 3;

        /// <summary>
        /// Exceeded below avg
        /// </summary>
        public const int EXCEEDED_BELOW_AVG = 4;

        public const int EXCEEDED_RISING = 5;

        public const int EXCEEDED_FALLING = 6;

        /// <summary>
        /// Request, You can create StudyDesign and ParameterGroup before Study, during gate-in process
        /// </summary>
        public const string RQ_CREATE_SC = "rqCreateSc";

        /// <summary>
        /// Sample class can create parameter group before StudyDesign (for Immunisation class)
        /// </summary>
        public const string SC_CREATE_PG = "scCreatePg";

        /// <summary>
        /// When StudyDesign is created, create Parameters Groups for its SampleClasses
        /// </summary>
        public const string SD_CREATE_SC_PG = "sdCreateScPg";

        /// <summary>
        /// When new Worksheet is created, create Sample Class for source technology only (for Immunisation class)
        /// </summary>
        public const string WS_CREATE_SC = "wsCreateSc";

        /// <summary>
        /// Load case for 
        /// Configuration
        /// Users and groups
        /// </summary>
        public const int CONFIG_BASIC_LC = 1000000;

        /// <summary>
        /// Load case id for Charts
        /// </summary>
        public const int CHARTS_LC = 1000001;

        /// <summary>
        /// Load case for system configuration
        /// </summary>
        public const int CONFIGURATIONAL_LC = 1000002;

        /// <summary>
        /// Load case for Equipment
        /// </summary>
        public const int EQUIPMENT_LC = 1000003;

        /// <summary>
        /// Load case id for Info Details (DDL, Service Requests)
        /// </summary>
        public const int INFO_DETAILS_LC = 1000004;

        /// <summary>
        /// Info card load case id
        /// </summary>
        public const int INFO_CARD_LC = 1000005;

        /// <summary>
        /// Load case id for Run
        /// </summary>
        public const int OPERATIONAL_LC = 1000006;

        /// <summary>
        /// Load case for Specifications
        /// </summary>
        public const int SPECIFICATION_LC = 1000007;

        /// <summary>
        /// Load case id for Basic configuration and User management
        /// </summary>
        public const int USER_MANAGEMENT_LC = 1000008;

        /// <summary>
        /// Load case id for Workspaces
        /// </summary>
        public const int WORKSPACES_LC = 1000009;

        /// <summary>
        /// Load case id for Worksheets
        /// </summary>
        public const int WORKSHEET_LC = 1000010;

        /// <summary>
        /// Status for Initial (Starting, comming from DDL) status.
        /// </summary>
        public const int INITIAL_STATUS = 1000000;

        public const int ANY_STATUS = 1000001;

        /// <summary>
        /// Status for
        /// Just Defined,
        /// Plan,
        /// Test,
        /// Historic.
        /// These are first states after something is created but before assigning.
        /// </summary>
        public const int AFTER_INITIAL_STATUS = 1000002;

        /// <summary>
        /// Grid configurational status.
        /// Used for mopulating configurational grids and for access tracking.
        /// </summary>
        public const int INITIAL_CONFIGURATIONAL_STATUS = 1000003;

        /// <summary>
        /// Grid User management status.
        /// Used for mopulating configurational grids and for access tracking.
        /// </summary>
        public const int INITIAL_USER_MANAGEMENT_STATUS = 1000006;

        /// <summary>
        /// Grid Configurational Basic status.
        /// Used for mopulating configurational grids and for access tracking.
        /// </summary>
        public const int INITIAL_CONFIGURATIONAL_BASIC_STATUS = 1000006;

        /// <summary>
        /// Status for
        /// Closed,
        /// Finished,
        /// Historic.
        /// These are first states after something is created but before assigning.
        /// </summary>
        public const int HISTORIC_SS = 1000004;

        /// <summary>
        /// Status for 
        /// Just Defined,
        /// Plan,
        /// Test,
        /// Historic.
        /// These are first states after something is created but before assigning.
        /// </summary>
        public const int PLANNED_SS = 1000005;

        /// <summary>
        /// Status for Deleted (but is finished scheduling so it is hidden)
        /// </summary>
        public const int CANCELED_SS = 1000026;


        /// <summary>
        /// Status to
        /// Delete.
        /// </summary>
        public const int TO_BE_DELETED_STATUS = 1000007;

        /// <summary>
        /// Security Operation Result Code Passed
        /// </summary>
        public const int PASSED = 1000029;

        /// <summary>
        /// Security Operation Result Code Expired
        /// </summary>
        public const int EXPIRED = 1000031;

        /// <summary>
        /// Security Operation Result Code Irrelevant
        /// </summary>
        public const int IRRELEVANT = 1000032;

        public const string TRAINING_CLASS = "TR";
        public const string REQUEST_CLASS = "RQ";

        public const int UNKNOWN_SAMPLE = 5;
        public const int UNKNOWN_METHOD_CELL = 10;
        public const int POSITIVE_CONTROL_SAMPLE = 1;
        public const int NEGATIVE_CONTROL_SAMPLE = 2;
        public const int POSITIVE_CONTROL_CELL = 6;
        public const int NEGATIVE_CONTROL_CELL = 7;        

        public const string ELRIVEL = "ELRIVEL";

        public const string DATABASE_VERSION = "DATABASE_VERSION";

        public const string AlignLabelToLeftInstallDateForMeAndIp = "AlignLabelToLeftInstallDateForMeAndIp";

        public const string SystemStatusDescription = "System";

        public const string SystemStatusDesc = "SY";

        public const int DEFAULT_NODE_INTERVAL = 1000000; // Every day on all Selected Node
    }
}
