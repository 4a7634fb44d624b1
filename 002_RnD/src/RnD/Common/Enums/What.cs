using System;
using System.Collections.Generic;
using System.Linq;

namespace RnD.Common.Enums {
    /// <summary>
    /// enum data type consisting of all auditable events, 
    /// starting with the ENTITY_TYPE information in order of entities, ordered alphabetically. Shortcutted as WHAT
    /// </summary>
    public enum What {
        /// <summary>
        /// Price Attribute Updated
        /// </summary>
        PriceAttributeUpdated,
        /// <summary>
        /// Price Attribute Added
        /// </summary>
        PriceAttributeAdded,
        /// <summary>
        /// Price Attribute Deleted
        /// </summary>
        PriceAttributeDeleted,

        /// <summary>
        /// Plate Type Method Cell Removed
        /// </summary>
        PlateTypeMtCellRemoved,
        /// <summary>
        /// Plate Type Method Cell Added
        /// </summary>
        PlateTypeMtCellAdded,

        /// <summary>
        /// Plate Type Well Removed
        /// </summary>
        PlateTypeWellRemoved,
        /// <summary>
        /// Plate Type Well Added
        /// </summary>
        PlateTypeWellAdded,
        /// <summary>
        /// Plate Type Well Updated
        /// </summary>
        PlateTypeWellUpdated,

        /// <summary>
        /// Component Function Transferred
        /// </summary>
        ComponentFunctionTransferred,
        /// <summary>
        /// Component Group Transferred
        /// </summary>
        ComponentGroupTransferred,
        /// <summary>
        /// Status Transferred
        /// </summary>
        StatusTransferred,
        /// <summary>
        /// Allergen Transferred
        /// </summary>
        AllergenTransferred,
        /// <summary>
        /// Regulation Transferred
        /// </summary>
        RegulationTransferred,
        /// <summary>
        /// Synonym Transferred
        /// </summary>
        SynonymTransferred,
        /// <summary>
        /// Component Transferred
        /// </summary>
        ComponentTransferred,

        /// <summary>
        /// Plate Type Attribute Removed
        /// </summary>
        PlateTypeAttributeRemoved,
        /// <summary>
        /// Plate Type InfoProfile Attribute Updated
        /// </summary>
        PlateTypeInfoProfileAttributeUpdated,
        /// <summary>
        /// Plate Type InfoProfile Attribute Added
        /// </summary>
        PlateTypeInfoProfileAttributeAdded,
        /// <summary>
        /// Plate Type InfoProfile Attribute Removed
        /// </summary>
        PlateTypeInfoProfileAttributeRemoved,
        /// <summary>
        /// Plate Type InfoProfile Added
        /// </summary>
        PlateTypeInfoProfileAdded,
        /// <summary>
        /// Plate Type InfoProfile Deleted
        /// </summary>
        PlateTypeInfoProfileDeleted,
        /// <summary>
        /// Plate Type InfoProfile Updated
        /// </summary>
        PlateTypeInfoProfileUpdated,
        /// <summary>
        /// Plate Type Attribute Added
        /// </summary>
        PlateTypeAttributeAdded,
        /// <summary>
        /// Plate Type Attribute Updated
        /// </summary>
        PlateTypeAttributeUpdated,
        /// <summary>
        /// Plate Type Updated
        /// </summary>
        PlateTypeUpdated,
        /// <summary>
        /// Plate Type Copied
        /// </summary>
        PlateTypeCopied,
        /// <summary>
        /// Plate Type Version Created
        /// </summary>
        PlateTypeVersionCreated,
        /// <summary>
        /// Plate Type Created
        /// </summary>
        PlateTypeCreated,

        /// <summary>
        /// User Access Right Added
        /// </summary>
        UserAccessRightAdded,
        /// <summary>
        /// User Access Right Modified
        /// </summary>
        UserAccessRightModified,
        /// <summary>
        /// User Access Right Removed
        /// </summary>
        UserAccessRightRemoved,

        /// <summary>
        /// User Profile Access Right Added
        /// </summary>
        UserProfileAccessRightAdded,
        /// <summary>
        /// User Profile Access Right Modified
        /// </summary>
        UserProfileAccessRightModified,
        /// <summary>
        /// User Profile Access Right Removed
        /// </summary>
        UserProfileAccessRightRemoved,

        /// <summary>
        /// Added Comment
        /// </summary>
        AddedComment,
        /// <summary>
        /// Added Info Field Definition With Document List
        /// </summary>
        AddedInfoFieldDefinitionWithDocumentList,
        /// <summary>
        /// Added Method Cell With Document List
        /// </summary>
        AddedMethodCellWithDocumentList,
        /// <summary>
        /// Allergen Copied
        /// </summary>
        AllergenCopied,
        /// <summary>
        /// Allergen Created
        /// </summary>
        AllergenCreated,
        /// <summary>
        /// Allergen Updated
        /// </summary>
        AllergenUpdated,
        /// <summary>
        /// Attribute Copied
        /// </summary>
        AttributeCopied,
        /// <summary>
        /// Attribute Created
        /// </summary>
        AttributeCreated,
        /// <summary>
        /// Attribute Updated
        /// </summary>
        AttributeUpdated,
        /// <summary>
        /// Attribute Value List Created
        /// </summary>
        AttributeValueListCreated,
        /// <summary>
        /// Attribute Value List Updated
        /// </summary>
        AttributeValueListUpdated,
        /// <summary>
        /// Attribute Version Created
        /// </summary>
        AttributeVersionCreated,
        /// <summary>
        /// AU Transferred
        /// </summary>
        AuTransferred,
        /// <summary>
        /// BillOfMaterialItemAttributeAdded
        /// </summary>
        BillOfMaterialItemAttributeAdded,
        /// <summary>
        /// BillOfMaterialItemAttributeDeleted
        /// </summary>
        BillOfMaterialItemAttributeDeleted,
        /// <summary>
        /// BillOfMaterialItemAttributeUpdated
        /// </summary>
        BillOfMaterialItemAttributeUpdated,
        /// <summary>
        /// BillOfMaterialItemAxUnitUpdated
        /// </summary>
        BillOfMaterialItemAuUpdated,
        /// <summary>
        /// BomHeaderAdded
        /// </summary>
        BomHeaderAdded,
        /// <summary>
        /// BomHeaderUpdated
        /// </summary>
        BomHeaderUpdated,
        /// <summary>
        /// BomHeaderDeleted
        /// </summary>
        BomHeaderDeleted,
        /// <summary>
        /// BomItemAdded
        /// </summary>
        BomItemAdded,
        /// <summary>
        /// BomItemUpdated
        /// </summary>
        BomItemUpdated,
        /// <summary>
        /// BomItemDeleted
        /// </summary>
        BomItemDeleted,
        /// <summary>
        /// Chart Created
        /// </summary>
        ChartCreated,
        /// <summary>
        /// Chart Type Assigned
        /// </summary>
        ChartTypeAssigned,
        /// <summary>
        /// Chart Type Attribute Added
        /// </summary>
        ChartTypeAttributeAdded,
        /// <summary>
        /// Chart Type Attribute Deleted
        /// </summary>
        ChartTypeAttributeDeleted,
        /// <summary>
        /// Chart Type Attribute Updated
        /// </summary>
        ChartTypeAttributeUpdated,
        /// <summary>
        /// Chart Type Copied
        /// </summary>
        ChartTypeCopied,
        /// <summary>
        /// Chart Type Created
        /// </summary>
        ChartTypeCreated,
        /// <summary>
        /// Chart Type Removed
        /// </summary>
        ChartTypeRemoved,
        /// <summary>
        /// Chart Type Updated
        /// </summary>
        ChartTypeUpdated,
        /// <summary>
        /// Chart Type Style Updated
        /// </summary>
        ChartTypeStyleUpdated,
        /// <summary>
        /// Chart Type Style Added
        /// </summary>
        ChartTypeStyleAdded,
        /// <summary>
        /// Chart Type Style Removed
        /// </summary>
        ChartTypeStyleRemoved,
        /// <summary>
        /// Chart Type Transferred
        /// </summary>
        ChartTypeTransferred,
        /// <summary>
        /// Chart Type Version Created
        /// </summary>
        ChartTypeVersionCreated,
        /// <summary>
        /// Equipment Child Updated
        /// </summary>
        EquipmentChildUpdated,
        /// <summary>
        /// Comment Added
        /// </summary>
        Commented,
        /// <summary>
        /// Competence Copied
        /// </summary>
        CompetenceCopied,
        /// <summary>
        /// Competence Created
        /// </summary>
        CompetenceCreated,
        /// <summary>
        /// Competence Updated
        /// </summary>
        CompetenceUpdated,
        /// <summary>
        /// Component Function Added
        /// </summary>
        ComponentFunctionAdded,
        /// <summary>
        /// Component Function Deleted
        /// </summary>
        ComponentFunctionDeleted,
        /// <summary>
        /// Component Group Added
        /// </summary>
        ComponentGroupAdded,
        /// <summary>
        /// Component Group Deleted
        /// </summary>
        ComponentGroupDeleted,
        /// <summary>
        /// Condition Set Added
        /// </summary>
        ConditionSetAdded,
        /// <summary>
        /// Condition Set Condition Added
        /// </summary>
        ConditionSetConditionAdded,
        /// <summary>
        /// Condition Set Condition Updated
        /// </summary>
        ConditionSetConditionUpdated,
        /// <summary>
        /// Condition Set Updated
        /// </summary>
        ConditionSetUpdated,
        /// <summary>
        /// No member has an explicit value, so each one's number is its position in the list,
        /// counted from zero at PriceAttributeUpdated. Adding, removing or moving a member here
        /// changes the number of this one and of every member after it.
        /// </summary>
        ContactCreated,
        /// <summary>
        /// Any audit record that holds an event type as its integer keeps the number it had when
        /// written, so a shifted list would make older records read as a different event.
        /// </summary>
        ContactUpdated,
        /// <summary>
        /// The Contact members sit after ConditionSetUpdated and before the InfoField ones; their
        /// place, not their spelling, sets their numbers.
        /// </summary>
        ContactAttributeAdded,
        ContactAttributeRemoved,
        ContactAttributeUpdated,
        /// <summary>
        /// Created Info Field With Document List
        /// </summary>
        CreatedInfoFieldWithDocumentList,
        /// <summary>
        /// Created Method Cell With Document List
        /// </summary>
        CreatedMethodCellWithDocumentList,
        /// <summary>
        /// Document
        /// </summary>
        Document,
        /// <summary>
        /// Document Added
        /// </summary>
        DocumentAdded,
        /// <summary>
        /// Document Attribute Deleted
        /// </summary>
        DocumentAttributeDeleted,
        /// <summary>
        /// Document Attribute Updated
        /// </summary>
        DocumentAttributeUpdated,
        /// <summary>
        /// Document AU Added
        /// </summary>
        DocumentAuAdded,
        /// <summary>
        /// Document Created
        /// </summary>
        DocumentCreated,
        /// <summary>
        /// DocumentDownloaded has no summary of its own, but it still takes the next number after
        /// DocumentCreated, one lower than DocumentDownloadedFromInfoField.
        /// </summary>
        DocumentDownloaded,
        /// <summary>
        /// Document Downloaded From Info Field
        /// </summary>
        DocumentDownloadedFromInfoField,
        /// <summary>
        /// Document Downloaded From Info Field Definition
        /// </summary>
        DocumentDownloadedFromInfoFieldDefinition,
        /// <summary>
        /// Document Downloaded From Info Field Definition Detailed
        /// </summary>
        DocumentDownloadedFromInfoFieldDefinitionDetailed,
        /// <summary>
        /// The MeCell pair follows the InfoFieldDefinition variants and comes before the MtCell
        /// pair; keep the two names as written, since each is a distinct member with its own
        /// number.
        /// </summary>
        DocumentDownloadedFromMeCell,
        /// <summary>
        /// The Detailed form is a separate member, one higher than its plain form just above.
        /// </summary>
        DocumentDownloadedFromMeCellDetailed,
        /// <summary>
        /// Document Downloaded From Method Cell Definition
        /// </summary>
        DocumentDownloadedFromMtCellDefinition,
        /// <summary>
        /// Document Downloaded From Method Cell Definition Detailed
        /// </summary>
        DocumentDownloadedFromMtCellDefinitionDetailed,
        /// <summary>
        /// These seven Detailed download members run in this fixed order, Ev, Pl, Rq, Sc, Sp, Wf,
        /// Ws, and take seven consecutive numbers.
        /// </summary>
        DocumentDownloadedFromEvInfoFieldDetailed,
        /// <summary>
        /// Putting a new variant among them would push every later member, up to the last one in
        /// the enum, one number higher.
        /// </summary>
        DocumentDownloadedFromPlInfoFieldDetailed,
        DocumentDownloadedFromRqInfoFieldDetailed,
        DocumentDownloadedFromScInfoFieldDetailed,
        DocumentDownloadedFromSpInfoFieldDetailed,
        DocumentDownloadedFromWfInfoFieldDetailed,
        /// <summary>
        /// The next member, DocumentUpdated, is numbered one above this one.
        /// </summary>
        DocumentDownloadedFromWsInfoFieldDetailed,
        /// <summary>
        /// Document Updated
        /// </summary>
        DocumentUpdated,
        /// <summary>
        /// Document Uploaded
        /// </summary>
        DocumentUploaded,
        /// <summary>
        /// Document VersionC reated
        /// </summary>
        DocumentVersionCreated,
        /// <summary>
        /// Electronic Signature Failed
        /// </summary>
        ElectronicSignatureFailed,
        /// <summary>
        /// Electronic Signature Succeded
        /// </summary>
        ElectronicSignatureSucceded,
        /// <summary>
        /// Enquiry Attribute Deleted
        /// </summary>
        EnquiryAttributeDeleted,
        /// <summary>
        /// Enquiry Attribute Updated
        /// </summary>
        EnquiryAttributeUpdated,
        /// <summary>
        /// Enquiry AU Added
        /// </summary>
        EnquiryAuAdded,
        /// <summary>
        /// Enquiry Component Attribute Added
        /// </summary>
        EnquiryComponentAttributeAdded,
        /// <summary>
        /// Enquiry Component Attribute Deleted
        /// </summary>
        EnquiryComponentAttributeDeleted,
        /// <summary>
        /// Enquiry Component Attribute Updated
        /// </summary>
        EnquiryComponentAttributeUpdated,
        /// <summary>
        /// Enquiry Component Created
        /// </summary>
        EnquiryComponentCreated,
        /// <summary>
        /// Enquiry Created
        /// </summary>
        EnquiryCreated,
        /// <summary>
        /// Enquiry Info Card Created
        /// </summary>
        EnquiryInfoCardCreated,
        /// <summary>
        /// Enquiry Info Field Updated
        /// </summary>
        EnquiryInfoFieldUpdated,
        /// <summary>
        /// Equipment Contact Method Details Saved
        /// </summary>
        EqCtMtSave,
        /// <summary>
        /// Equipment Added
        /// </summary>
        EquipmentAdded,
        /// <summary>
        /// Equipment Attribute Added
        /// </summary>
        EquipmentAttributeAdded,
        /// <summary>
        /// Equipment Attribute Deleted
        /// </summary>
        EquipmentAttributeDeleted,
        /// <summary>
        /// Equipment Attribute Updated
        /// </summary>
        EquipmentAttributeUpdated,
        /// <summary>
        /// Equipment Constant Added
        /// </summary>
        EquipmentConstantAdded,
        /// <summary>
        /// EquipmentConstantRemoved
        /// </summary>
        EquipmentConstantRemoved,
        /// <summary>
        /// EquipmentConstantUpdated
        /// </summary>
        EquipmentConstantUpdated,
        /// <summary>
        /// Equipment Copied
        /// </summary>
        EquipmentCopied,
        /// <summary>
        /// Equipment Created
        /// </summary>
        EquipmentCreated,
        /// <summary>
        /// Equipment Detailed Property Added
        /// </summary>
        EquipmentDetailedPropertyAdded,
        /// <summary>
        /// Equipment Detailed Property Removed
        /// </summary>
        EquipmentDetailedPropertyRemoved,
        /// <summary>
        /// Equipment Detailed Property Updated
        /// </summary>
        EquipmentDetailedPropertyUpdated,
        /// <summary>
        /// Equipment Intervention Added
        /// </summary>
        EquipmentInterventionAdded,
        /// <summary>
        /// Equipment Intervention Added Simple
        /// </summary>
        EquipmentInterventionAddedSimple,
        /// <summary>
        /// Equipment Intervention Removed
        /// </summary>
        EquipmentInterventionRemoved,
        /// <summary>
        /// Equipment Intervention Created With Sample Type
        /// </summary>
        EquipmentInterventionCreatedWithSampleType,
        /// <summary>
        /// EquipmentInterventionStartedWithoutSampleType
        /// </summary>
        EquipmentInterventionStartedWithoutSampleType,
        /// <summary>
        /// EquipmentInterventionStartedWithSampleType
        /// </summary>
        EquipmentInterventionStartedWithSampleType,
        /// <summary>
        /// EquipmentInterventionStartedManuallyWithoutSampleType
        /// </summary>
        EquipmentInterventionStartedManuallyWithoutSampleType,
        /// <summary>
        /// EquipmentInterventionStartedManuallyWithSampleType
        /// </summary>
        EquipmentInterventionStartedManuallyWithSampleType,
        /// <summary>
        /// Equipment Intervention Updated
        /// </summary>
        EquipmentInterventionUpdated,
        /// <summary>
        /// Equipment Intervention Updated
        /// </summary>
        EquipmentInterventionUpdatedSimple,
        /// <summary>
        /// Equipment Intervention Validated
        /// </summary>
        EquipmentInterventionValidated,
        /// <summary>
        /// Equipment Intervention Validated
        /// </summary>
        EquipmentInterventionValidatedSimple,
        /// <summary>
        /// Equipment Intervention Invalidated
        /// </summary>
        EquipmentInterventionInvalidated,
        /// <summary>
        /// Equipment Intervention Invalidated with Sample Type
        /// </summary>
        EquipmentInterventionInvalidatedWithSampleType,
        /// <summary>
        /// Equipment Removed
        /// </summary>
        EquipmentRemoved,
        /// <summary>
        /// Equipment Type Added
        /// </summary>
        EquipmentTypeAdded,
        /// <summary>
        /// Equipment Type Removed
        /// </summary>
        EquipmentTypeRemoved,
        /// <summary>
        /// Equipment Updated
        /// </summary>
        EquipmentUpdated,
        /// <summary>
        /// Equipment Transferred
        /// </summary>
        EquipmentTransferred,
        /// <summary>
        /// EvaluateSampleMethodDetails has no summary; it keeps its place between
        /// EquipmentTransferred and ExtendedEffectiveFromDate, and that place sets its number.
        /// </summary>
        EvaluateSampleMethodDetails,
        /// <summary>
        /// Effective From Date Extended
        /// </summary>
        ExtendedEffectiveFromDate,
        /// <summary>
        /// Formulation Layout Added
        /// </summary>
        FormulationLayoutAdded,
        /// <summary>
        /// Formulation Layout Removed
        /// </summary>
        FormulationLayoutRemoved,
        /// <summary>
        /// Formula Workbench Attribute Added
        /// </summary>
        FormulaWorkbenchAttributeAdded,
        /// <summary>
        /// Formula Workbench Attribute Added which eventually calls a Remove
        /// </summary>
        FormulaWorkbenchAttributeAddedPlusRemove,
        /// <summary>
        /// Formula Workbench Attribute Deleted
        /// </summary>
        FormulaWorkbenchAttributeDeleted,
        /// <summary>
        /// Formula Workbench Attribute Updated
        /// </summary>
        FormulaWorkbenchAttributeUpdated,
        /// <summary>
        /// Formula Workbench Calculated Parameter Added
        /// </summary>
        FormulaWorkbenchCalculatedParameterAdded,
        /// <summary>
        /// Formula Workbench Calculated Parameter Added which eventually calls a remove
        /// </summary>
        FormulaWorkbenchCalculatedParameterAddedPlusRemove,
        /// <summary>
        /// Formula Workbench Calculated Parameter Deleted
        /// </summary>
        FormulaWorkbenchCalculatedParameterDeleted,
        /// <summary>
        /// Formula Workbench Calculated Parameter Formula Updated
        /// </summary>
        FormulaWorkbenchCalculatedParameterFormulaUpdated,
        /// <summary>
        /// Formula Workbench Column Added
        /// </summary>
        FormulaWorkbenchColumnAdded,
        /// <summary>
        /// Formula Workbench Column Added
        /// </summary>
        FormulaWorkbenchColumnAddedPlusRemove,
        /// <summary>
        /// Formula Workbench Column Deleted
        /// </summary>
        FormulaWorkbenchColumnDeleted,
        /// <summary>
        /// Formula Workbench Column Moved
        /// </summary>
        FormulaWorkbenchColumnMoved,
        /// <summary>
        /// Formula Workbench Column Moved Plus Remove Object
        /// </summary>
        FormulaWorkbenchColumnMovedPlusRemoveObject,
        /// <summary>
        /// Formula Workbench Column Property Updated
        /// </summary>
        FormulaWorkbenchColumnPropertyUpdated,
        /// <summary>
        /// Formula Workbench Component Added
        /// </summary>
        FormulaWorkbenchComponentAdded,
        /// <summary>
        /// Formula Workbench Component Deleted
        /// </summary>
        FormulaWorkbenchComponentDeleted,
        /// <summary>
        /// Formula Workbench Component Updated
        /// </summary>
        FormulaWorkbenchComponentUpdated,
        /// <summary>
        /// Formula Workbench Favorite Added
        /// </summary>
        FormulaWorkbenchFavoriteAdded,
        /// <summary>
        /// Formula Workbench Favorite Deleted
        /// </summary>
        FormulaWorkbenchFavoriteDeleted,
        /// <summary>
        /// Formula Workbench Favorite Updated
        /// </summary>
        FormulaWorkbenchFavoriteUpdated,
        /// <summary>
        /// Formula Workbench Material Added
        /// </summary>
        FormulaWorkbenchMaterialAdded,
        /// <summary>
        /// Formula Workbench Material Deleted
        /// </summary>
        FormulaWorkbenchMaterialDeleted,
        /// <summary>
        /// Formula Workbench Material Refreshed
        /// </summary>
        FormulaWorkbenchMaterialRefreshed,
        /// <summary>
        /// Formula Workbench Material Updated
        /// </summary>
        FormulaWorkbenchMaterialUpdated,
        /// <summary>
        /// Formula Workbench Parameter Added
        /// </summary>
        FormulaWorkbenchParameterAdded,
        /// <summary>
        /// Formula Workbench Parameter Added Plus Remove
        /// </summary>
        FormulaWorkbenchParameterAddedPlusRemove,
        /// <summary>
        /// Formula Workbench Parameter Deleted
        /// </summary>
        FormulaWorkbenchParameterDeleted,
        /// <summary>
        /// Formula Workbench Parameter Updated
        /// </summary>
        FormulaWorkbenchParameterUpdated,
        /// <summary>
        /// Formula Workbench Price Added
        /// </summary>
        FormulaWorkbenchPriceAdded,
        /// <summary>
        /// Formula Workbench Price Added Plus Remove
        /// </summary>
        FormulaWorkbenchPriceAddedPlusRemove,
        /// <summary>
        /// Formula Workbench Price Deleted
        /// </summary>
        FormulaWorkbenchPriceDeleted,
        /// <summary>
        /// Formula Workbench Price Updated
        /// </summary>
        FormulaWorkbenchPriceUpdated,
        /// <summary>
        /// Formula Workbench Standard Column Deleted
        /// </summary>
        FormulaWorkbenchStandardColumnDeleted,
        /// <summary>
        /// Frame Attribute Added
        /// </summary>
        FrameAttributeAdded,
        /// <summary>
        /// Frame Attribute Deleted
        /// </summary>
        FrameAttributeDeleted,
        /// <summary>
        /// Frame Attribute Updated
        /// </summary>
        FrameAttributeUpdated,
        /// <summary>
        /// Framework Context Created
        /// </summary>
        FrameContextCreated,
        /// <summary>
        /// Frame Copied
        /// </summary>
        FrameCopied,
        /// <summary>
        /// Frame Created
        /// </summary>
        FrameCreated,
        /// <summary>
        /// Frame InfoProfile Added
        /// </summary>
        FrameInfoProfileAdded,
        /// <summary>
        /// Frame InfoProfile Attribute Added
        /// </summary>
        FrameInfoProfileAttributeAdded,
        /// <summary>
        /// Frame InfoProfile Attribute Deleted
        /// </summary>
        FrameInfoProfileAttributeDeleted,
        /// <summary>
        /// Frame InfoProfile Attribute Updated
        /// </summary>
        FrameInfoProfileAttributeUpdated,
        /// <summary>
        /// Frame InfoProfile Deleted
        /// </summary>
        FrameInfoProfileDeleted,
        /// <summary>
        /// Frame InfoProfile Updated
        /// </summary>
        FrameInfoProfileUpdated,
        /// <summary>
        /// Frame Transferred
        /// </summary>
        FrameTransferred,
        /// <summary>
        /// Frame  Updated
        /// </summary>
        FrameUpdated,
        /// <summary>
        /// Frame VersionC reated
        /// </summary>
        FrameVersionCreated,
        /// <summary>
        /// Function Copied
        /// </summary>
        FunctionCopied,
        /// <summary>
        /// Function Created
        /// </summary>
        FunctionCreated,
        /// <summary>
        /// Function Updated
        /// </summary>
        FunctionUpdated,
        /// <summary>
        /// Group Copied
        /// </summary>
        GroupCopied,
        /// <summary>
        /// Group Created
        /// </summary>
        GroupCreated,
        /// <summary>
        /// Group Updated
        /// </summary>
        GroupUpdated,
        /// <summary>
        /// Informationfield Transferred
        /// </summary>
        IeTransferred,
        /// <summary>
        /// InfoCard Attribute Added
        /// </summary>
        InfoCardAttributeAdded,
        /// <summary>
        /// InfoCard Attribute Removed
        /// </summary>
        InfoCardAttributeRemoved,
        /// <summary>
        /// InfoCard Attribute Updated
        /// </summary>
        InfoCardAttributeUpdated,
        /// <summary>
        /// InfoCard Deleted
        /// </summary>
        InfoCardDeleted,
        /// <summary>
        /// InfoCard Manually Added
        /// </summary>
        InfoCardManuallyAdded,
        /// <summary>
        /// Info Field Component Added
        /// </summary>
        InfoFieldComponentAdded,
        /// <summary>
        /// Info Field Component Removed
        /// </summary>
        InfoFieldComponentRemoved,
        /// <summary>
        /// Info Field Component Updated
        /// </summary>
        InfoFieldComponentUpdated,
        /// <summary>
        /// Info Field Component Allergen Added
        /// </summary>
        InfoFieldComponentAllergenAdded,
        /// <summary>
        /// Info Field Component Allergen Removed
        /// </summary>
        InfoFieldComponentAllergenRemoved,
        /// <summary>
        /// Info Field Component Attribute Added
        /// </summary>
        InfoFieldComponentAttributeAdded,
        /// <summary>
        /// Info Field Component Attribute Deleted
        /// </summary>
        InfoFieldComponentAttributeDeleted,
        /// <summary>
        /// Info Field Component Attribute Updated
        /// </summary>
        InfoFieldComponentAttributeUpdated,
        /// <summary>
        /// Info Field Already Added InfoProfile Updated
        /// </summary>
        InfoFieldDeAlreadyAddedInfoProfileUpdated,
        /// <summary>
        /// Info Field Definition Attribute Added
        /// </summary>
        InfoFieldDefAttributeAdded,
        /// <summary>
        /// Info Field Definition Attribute Deleted
        /// </summary>
        InfoFieldDefAttributeDeleted,
        /// <summary>
        /// Info Field Definition Attribute Updated
        /// </summary>
        InfoFieldDefAttributeUpdated,
        /// <summary>
        /// Info Field Definition Created
        /// </summary>
        InfoFieldDefCreated,
        /// <summary>
        /// Info Field Definition Document Added
        /// </summary>
        InfoFieldDefinitionDocumentAddedToList,
        /// <summary>
        /// Info Field Definition Document Removed
        /// </summary>
        InfoFieldDefinitionDocumentRemovedFromList,
        /// <summary>
        /// Info Field Definition Document List Updated
        /// </summary>
        InfoFieldDefinitionDocumentListUpdated,
        /// <summary>
        /// Info Field Definition Copied
        /// </summary>
        InfoFieldDefinitionCopied,
        /// <summary>
        /// Info Field Definition Updated
        /// </summary>
        InfoFieldDefUpdated,
        /// <summary>
        /// Info Field Definition Version Created
        /// </summary>
        InfoFieldDefVersionCreated,
        /// <summary>
        /// Info Field Deleted
        /// </summary>
        InfoFieldDeleted,
        /// <summary>
        /// Info Field Document Added
        /// </summary>
        InfoFieldDocumentAddedToList,
        /// <summary>
        /// Info Field Document Removed
        /// </summary>
        InfoFieldDocumentRemovedFromList,
        /// <summary>
        /// Info Field Document List Updated
        /// </summary>
        InfoFieldDocumentListUpdated,
        /// <summary>
        /// Info Field Layout Added
        /// </summary>
        InfoFieldLayoutAdded,
        /// <summary>
        /// Info Field Layout Defaulted
        /// </summary>
        InfoFieldLayoutDefaulted,
        /// <summary>
        /// Info Field Layout Deleted
        /// </summary>
        InfoFieldLayoutDeleted,
        /// <summary>
        /// Info Field Manually Added
        /// </summary>
        InfoFieldManuallyAdded,
        /// <summary>
        /// Info Field Updated
        /// </summary>
        InfoFieldUpdated,
        /// <summary>
        /// Info Profile Attribute Added
        /// </summary>
        InfoProfileAttributeAdded,
        /// <summary>
        /// Info Profile Attribute Deleted
        /// </summary>
        InfoProfileAttributeDeleted,
        /// <summary>
        /// Info Profile Attribute Updated
        /// </summary>
        InfoProfileAttributeUpdated,
        /// <summary>
        /// Info Profile Copied
        /// </summary>
        InfoProfileCopied,
        /// <summary>
        /// Info Profile Created
        /// </summary>
        InfoProfileCreated,
        /// <summary>
        /// Info Profile Info Field Definition Added
        /// </summary>
        InfoProfileInfoFieldDefAdded,
        /// <summary>
        /// Info Profile Info Field Definition Attribute Added
        /// </summary>
        InfoProfileInfoFieldDefAttributeAdded,
        /// <summary>
        /// Info Profile Info Field Definition Attribute Deleted
        /// </summary>
        InfoProfileInfoFieldDefAttributeDeleted,
        /// <summary>
        /// Info Profile Info Field Definition Attribute Updated
        /// </summary>
        InfoProfileInfoFieldDefAttributeUpdated,
        /// <summary>
        /// Info Profile Info Field Definition Updated
        /// </summary>
        InfoProfileInfoFieldDefUpdated,
        /// <summary>
        /// Info Profile Info Field Removed
        /// </summary>
        InfoProfileInfoFieldDeRemoved,
        /// <summary>
        /// Info Profile Updated
        /// </summary>
        InfoProfileUpdated,
        /// <summary>
        /// Info Profile VersionC reated
        /// </summary>
        InfoProfileVersionCreated,
        /// <summary>
        /// IP Axunit Updated
        /// </summary>
        IpAuUpdated,
        /// <summary>
        /// The IpIePs members form one run of eleven entries with IpTransferred, right after
        /// IpAuUpdated. Their names stand as written and each keeps its slot.
        /// </summary>
        IpIePsAdded,
        /// <summary>
        /// IpIePsAlrdyAdded is a separate member from IpIePsAdded above it; the two cannot be
        /// merged without renumbering everything that follows.
        /// </summary>
        IpIePsAlrdyAdded,
        /// <summary>
        /// The Au, Da and plain forms each come as Added, Deleted and Updated in that order; this
        /// order is part of their numbering.
        /// </summary>
        IpIePsAuAdded,
        IpIePsAuDeleted,
        IpIePsAuUpdated,
        IpIePsDaAdded,
        IpIePsDaDeleted,
        IpIePsDaUpdated,
        /// <summary>
        /// Removed and Updated come after the Da group here, not next to IpIePsAdded; reordering
        /// them for symmetry would change their numbers.
        /// </summary>
        IpIePsRemoved,
        IpIePsUpdated,
        /// <summary>
        /// IpTransferred ends the Ip run; LayoutCopied comes directly after it.
        /// </summary>
        IpTransferred,
        /// <summary>
        /// Layout Copied
        /// </summary>
        LayoutCopied,
        /// <summary>
        /// Layout Created
        /// </summary>
        LayoutCreated,
        /// <summary>
        /// Layout Details Added
        /// </summary>
        LayoutDetailsAdded,
        /// <summary>
        /// Layout Details Removed
        /// </summary>
        LayoutDetailsRemoved,
        /// <summary>
        /// Layout Details Updated
        /// </summary>
        LayoutDetailsUpdated,
        /// <summary>
        /// Bom Header Layout Details Added
        /// </summary>
        BomHeaderLayoutDetailsAdded,
        /// <summary>
        /// Bom Header Layout Details Removed
        /// </summary>
        BomHeaderLayoutDetailsRemoved,
        /// <summary>
        /// Bom Header Layout Details Updated
        /// </summary>
        BomHeaderLayoutDetailsUpdated,
        /// <summary>
        /// Layout Transferred
        /// </summary>
        LayoutTransferred,
        /// <summary>
        /// Layout VersionC reated
        /// </summary>
        LayoutVersionCreated,
        /// <summary>
        /// Layout Preference Added
        /// </summary>
        LayoutPreferenceAdded,
        /// <summary>
        /// Layout Preference Removed
        /// </summary>
        LayoutPreferenceRemoved,
        /// <summary>
        /// Layout Preference Updated
        /// </summary>
        LayoutPreferenceUpdated,
        /// <summary>
        /// Life Cycle Created
        /// </summary>
        LifeCycleCreated,
        /// <summary>
        /// Life Cycle Updated
        /// </summary>
        LifeCycleUpdated,
        /// <summary>
        /// Life Cycle Functional Access Right Dynamic Function Added
        /// </summary>
        LifeCycleFunctionalAccessRightDynamicFunctionAdded,
        /// <summary>
        /// Life Cycle Functional Access Right Dynamic Function Updated
        /// </summary>
        LifeCycleFunctionalAccessRightDynamicFunctionUpdated,
        /// <summary>
        /// Life Cycle Functional Access Right Any Flag Set
        /// </summary>
        LifeCycleFunctionalAccessRightAnyFlagSet,
        /// <summary>
        /// Life Cycle Functional Access Right Assigned To User Profile
        /// </summary>
        LifeCycleFunctionalAccessRightAssignedToUserProfile,
        /// <summary>
        /// Life Cycle Functional Access Right Unassigned From User Profile
        /// </summary>
        LifeCycleFunctionalAccessRightUnassignedFromUserProfile,
        /// <summary>
        /// Life Cycle Functional Access Right Assigned To User
        /// </summary>
        LifeCycleFunctionalAccessRightAssignedToUser,
        /// <summary>
        /// Life Cycle Functional Access Right Unassigned From User
        /// </summary>
        LifeCycleFunctionalAccessRightUnassignedFromUser,
        /// <summary>
        /// Life Cycle Status Added
        /// </summary>
        LifeCycleStatusAdded,
        /// <summary>
        /// Life Cycle Status Updated
        /// </summary>
        LifeCycleStatusUpdated,
        /// <summary>
        /// Life Cycle Status Removed
        /// </summary>
        LifeCycleStatusRemoved,
        /// <summary>
        /// Life Cycle Transition Added
        /// </summary>
        LifeCycleTransitionAdded,
        /// <summary>
        /// Life Cycle Transition Updated
        /// </summary>
        LifeCycleTransitionUpdated,
        /// <summary>
        /// Life Cycle Transition Removed
        /// </summary>
        LifeCycleTransitionRemoved,
        /// <summary>
        /// Life Cycle Life Cycle Type Added
        /// </summary>
        LifeCycleLifeCycleTypeAdded,
        /// <summary>
        /// Life Cycle Life Cycle Type Removed
        /// </summary>
        LifeCycleLifeCycleTypeRemoved,
        /// <summary>
        /// Life Cycle Action Function Added
        /// </summary>
        LifeCycleActionFunctionAdded,
        /// <summary>
        /// Life Cycle Action Function Removed
        /// </summary>
        LifeCycleActionFunctionRemoved,
        /// <summary>
        /// Life Cycle Version Created
        /// </summary>
        LifeCycleVersionCreated,
        /// <summary>
        /// Life Cycle Copied
        /// </summary>
        LifeCycleCopied,
        /// <summary>
        /// Location Copied
        /// </summary>
        LocationCopied,
        /// <summary>
        /// Location Created
        /// </summary>
        LocationCreated,
        /// <summary>
        /// Location Type Copied
        /// </summary>
        LocationTypeCopied,
        /// <summary>
        /// Location Type Created
        /// </summary>
        LocationTypeCreated,
        /// <summary>
        /// Location Type Updated
        /// </summary>
        LocationTypeUpdated,
        /// <summary>
        /// Location Type Transferred
        /// </summary>
        LocationTypeTransferred,
        /// <summary>
        /// Location Transferred
        /// </summary>
        LocationTransferred,
        /// <summary>
        /// Location Updated
        /// </summary>
        LocationUpdated,
        /// <summary>
        /// Location Allergen Added
        /// </summary>
        LocationAllergenAdded,
        /// <summary>
        /// Location Allergen Deleted
        /// </summary>
        LocationAllergenDeleted,
        /// <summary>
        /// Material Created
        /// </summary>
        MaterialCreated,
        /// <summary>
        /// Material Updated
        /// </summary>
        MaterialUpdated,
        /// <summary>
        /// MaterialAttributeDeleted
        /// </summary>
        MaterialAttributeDeleted,
        /// <summary>
        /// MaterialAttributeUpdated
        /// </summary>
        MaterialAttributeUpdated,
        /// <summary>
        /// MaterialAttributeAdded
        /// </summary>
        MaterialAttributeAdded,
        /// <summary>
        /// MaterialPlantAdded
        /// </summary>
        MaterialPlantAdded,
        /// <summary>
        /// MaterialPlantUpdated
        /// </summary>
        MaterialPlantUpdated,
        /// <summary>
        /// MaterialPlantDeleted
        /// </summary>
        MaterialPlantDeleted,
        /// <summary>
        /// Measurement Evaluation setting Canceled
        /// </summary>
        MeCancelled,
        /// <summary>
        /// Method Assigned To Worksheet
        /// </summary>
        MethodAssignedToWorksheet,
        /// <summary>
        /// MethodAssignmentFrequency
        /// </summary>
        MethodAssignmentFrequency,
        /// <summary>
        /// Method Attribute Added
        /// </summary>
        MethodAttributeAdded,
        /// <summary>
        /// Method Cell Created
        /// </summary>
        MethodCellCreated,
        /// <summary>
        /// Method Cell Document Added
        /// </summary>
        MethodCellDocumentAddedToList,
        /// <summary>
        /// Method Cell Document Removed
        /// </summary>
        MethodCellDocumentRemovedFromList,
        /// <summary>
        /// Method Cell Document List Updated
        /// </summary>
        MethodCellDocumentListUpdated,
        /// <summary>
        /// Method Cell List Updated
        /// </summary>
        MethodCellListUpdated,
        /// <summary>
        /// Reanalysis performed on solution
        /// </summary>
        MethodCellReanalysis,
        /// <summary>
        /// MethodCellUpdated
        /// </summary>
        MethodCellUpdated,
        /// <summary>
        /// Method Created
        /// </summary>
        MethodCreated,
        /// <summary>
        /// Method attribute created by a custom function, request and sample attribute imported or
        /// exported: the WHAT codes that 006's ExtendedAPI writes
        /// </summary>
        RNDMethodCreate,
        RqAuImportExport,
        ScAuImportExport,
        /// <summary>
        /// Method Definition Attribute Added
        /// </summary>
        MethodDefAttributeAdded,
        /// <summary>
        /// Method Definition Attribute Deleted
        /// </summary>
        MethodDefAttributeDeleted,
        /// <summary>
        /// Method Definition Attribute Updated
        /// </summary>
        MethodDefAttributeUpdated,
        /// <summary>
        /// Method Definition Competence Added
        /// </summary>
        MethodDefCompetenceAdded,
        /// <summary>
        /// Method Definition Competence Deleted
        /// </summary>
        MethodDefCompetenceDeleted,
        /// <summary>
        /// Method Definition Competence Updated
        /// </summary>
        MethodDefCompetenceUpdated,
        /// <summary>
        /// Method Definition Copied
        /// </summary>
        MethodDefCopied,
        /// <summary>
        /// Method Definition Created
        /// </summary>
        MethodDefCreated,
        /// <summary>
        /// Method Definition Equipment Added
        /// </summary>
        MethodDefEquipmentTypeAdded,
        /// <summary>
        /// Method Definition Equipment Deleted
        /// </summary>
        MethodDefEquipmentTypeDeleted,
        /// <summary>
        /// Method Definition Equipment Updated
        /// </summary>
        MethodDefEquipmentTypeUpdated,
        /// <summary>
        /// Method Definition Transferred
        /// </summary>
        MethodDefinitionTransferred,
        /// <summary>
        /// Method Definition Measurement Range Added
        /// </summary>
        MethodDefMeasurementRangeAdded,
        /// <summary>
        /// Method Definition Measurement Range Deleted
        /// </summary>
        MethodDefMeasurementRangeDeleted,
        /// <summary>
        /// Method Definition Measurement Range Updated
        /// </summary>
        MethodDefMeasurementRangeUpdated,
        /// <summary>
        /// Method Definition Method Cell Added
        /// </summary>
        MethodDefMethodCellAdded,
        /// <summary>
        /// Method Definition Method Cell Deleted
        /// </summary>
        MethodDefMethodCellDeleted,
        /// <summary>
        /// Method Definition Method Cell List Created
        /// </summary>
        MethodDefMethodCellListCreated,
        /// <summary>
        /// Method Definition Method Cell Updated
        /// </summary>
        MethodDefMethodCellUpdated,
        /// <summary>
        /// Method Definition Updated
        /// </summary>
        MethodDefUpdated,
        /// <summary>
        /// Method Definition set to Training mode
        /// </summary>
        MethodDefTrainingMode,
        /// <summary>
        /// Method Definition Versionc reated
        /// </summary>
        MethodDefVersionCreated,
        /// <summary>
        /// Method Details Updated
        /// </summary>
        MethodDetailsUpdated,
        /// <summary>
        /// Method GroupKey Created
        /// </summary>
        MethodGroupKeyCreated,
        /// <summary>
        /// Reanalysis performed on method
        /// </summary>
        MethodReanalysis,
        /// <summary>
        /// Method Result Updated 
        /// </summary>
        MethodResultUpdated,
        /// <summary>
        /// Method Updated
        /// </summary>
        MethodUpdated,
        /// <summary>
        /// Object Created
        /// </summary>
        ObjectCreated,
        /// <summary>
        /// Objects were removed from request
        /// </summary>
        ObjectsRemovedFromRequest,
        /// <summary>
        /// Status Change Automatically
        /// </summary>
        ObjectStatusChangedAutomatically,
        /// <summary>
        /// Status Changed Manually
        /// </summary>
        ObjectStatusChangedManually,
        /// <summary>
        /// Status Changed Manually
        /// </summary>
        ObjectStatusChangedManuallySubmittedForApproval,
        /// <summary>
        /// Object Was Approved By User
        /// </summary>
        ObjectWasApprovedByUser,
        /// <summary>
        /// Object Submitted And Approved By User
        /// </summary>
        ObjectSubmittedAndApprovedByUser,
        /// <summary>
        /// Parameter Attribute Added
        /// </summary>
        ParameterAttributeAdded,
        /// <summary>
        /// Parameter Created
        /// </summary>
        ParameterCreated,
        /// <summary>
        /// Parameter Definition Attribute Added
        /// </summary>
        ParameterDefinitionAttributeAdded,
        /// <summary>
        /// Parameter Definition Attribute Deleted
        /// </summary>
        ParameterDefinitionAttributeDeleted,
        /// <summary>
        /// Parameter Definition Attribute Updated
        /// </summary>
        ParameterDefinitionAttributeUpdated,
        /// <summary>
        /// Parameter Definition Copied
        /// </summary>
        ParameterDefinitionCopied,
        /// <summary>
        /// Parameter Definition Created
        /// </summary>
        ParameterDefinitionCreated,
        /// <summary>
        /// Parameter Definition Transferred
        /// </summary>
        ParameterDefinitionTransferred,
        /// <summary>
        /// Parameter Definition Updated
        /// </summary>
        ParameterDefinitionUpdated,
        /// <summary>
        /// Parameter Definition Method Definition Added
        /// </summary>
        ParameterDefMethodDefAdded,
        /// <summary>
        /// Parameter Definition Method Definition Attribute Added
        /// </summary>
        ParameterDefMethodDefAttributeAdded,
        /// <summary>
        /// Parameter Definition Method Definition Attribute Deleted
        /// </summary>
        ParameterDefMethodDefAttributeDeleted,
        /// <summary>
        /// Parameter Definition Method Definition Attribute Updated
        /// </summary>
        ParameterDefMethodDefAttributeUpdated,
        /// <summary>
        /// Parameter Definition Method Definition Deleted
        /// </summary>
        ParameterDefMethodDefDeleted,
        /// <summary>
        /// Parameter Definition Method Definition Updated
        /// </summary>
        ParameterDefMethodDefUpdated,
        /// <summary>
        /// Parameter Definition Versionc reated
        /// </summary>
        ParameterDefVersionCreated,
        /// <summary>
        /// Parameter Document Added
        /// </summary>
        ParameterDocumentAdded,
        /// <summary>
        /// Parameter Document Removed
        /// </summary>
        ParameterDocumentRemoved,
        /// <summary>
        /// Parameter GroupKey Attribute Added
        /// </summary>
        ParameterGroupAttributeAdded,
        /// <summary>
        /// RqLoAdded sits between ParameterGroupAttributeAdded and ParameterGroupCreated rather
        /// than with the other Rq or Request members. Moving it to an alphabetical slot would
        /// change its number and the numbers of everything between its old and new places.
        /// </summary>
        RqLoAdded,
        /// <summary>
        /// Parameter GroupKey Created
        /// </summary>
        ParameterGroupCreated,
        /// <summary>
        /// Reanalysis performed on parameter group
        /// </summary>
        ParameterGroupReanalysis,
        /// <summary>
        /// Parameter GroupKey Updated
        /// </summary>
        ParameterGroupUpdated,
        /// <summary>
        /// Parameter Profile Attribute Added
        /// </summary>
        ParameterProfileAttributeAdded,
        /// <summary>
        /// Parameter Profile Attribute Deleted
        /// </summary>
        ParameterProfileAttributeDeleted,
        /// <summary>
        /// Parameter Profile Attribute Updated
        /// </summary>
        ParameterProfileAttributeUpdated,
        /// <summary>
        /// ParameterProfileContextualRelationshipCreated
        /// </summary>
        ContextCreated,
        /// <summary>
        /// Parameter Profile Copied
        /// </summary>
        ParameterProfileCopied,
        /// <summary>
        /// Parameter Profile Created
        /// </summary>
        ParameterProfileCreated,
        /// <summary>
        /// Parameter Profile Parameter Definition Added
        /// </summary>
        ParameterProfileParameterDefAdded,
        /// <summary>
        /// Parameter Profile Parameter Definition Attribute Added
        /// </summary>
        ParameterProfileParameterDefAttributeAdded,
        /// <summary>
        /// Parameter Profile Parameter Definition Attribute Deleted
        /// </summary>
        ParameterProfileParameterDefAttributeDeleted,
        /// <summary>
        /// Parameter Profile Parameter Definition Attribute Updated
        /// </summary>
        ParameterProfileParameterDefAttributeUpdated,
        /// <summary>
        /// Parameter Profile Parameter Definition Removed
        /// </summary>
        ParameterProfileParameterDefRemoved,
        /// <summary>
        /// Parameter Profile Parameter Definition Updated
        /// </summary>
        ParameterProfileParameterDefUpdated,
        /// <summary>
        /// Parameter Profile Spec A Added
        /// </summary>
        ParameterProfileSpecAAdded,
        /// <summary>
        /// Parameter Profile Spec A Removed
        /// </summary>
        ParameterProfileSpecARemove,
        /// <summary>
        /// Parameter Profile Spec A Updated
        /// </summary>
        ParameterProfileSpecAUpdated,
        /// <summary>
        /// Parameter Profile Spec B Added
        /// </summary>
        ParameterProfileSpecBAdded,
        /// <summary>
        /// Parameter Profile Spec B Removed
        /// </summary>
        ParameterProfileSpecBRemove,
        /// <summary>
        /// Parameter Profile Spec B Updated
        /// </summary>
        ParameterProfileSpecBUpdated,
        /// <summary>
        /// Parameter Profile Spec C Added
        /// </summary>
        ParameterProfileSpecCAdded,
        /// <summary>
        /// Parameter Profile Spec C Removed
        /// </summary>
        ParameterProfileSpecCRemove,
        /// <summary>
        /// Parameter Profile Spec C Updated
        /// </summary>
        ParameterProfileSpecCUpdated,
        /// <summary>
        /// Parameter Profile Transferred
        /// </summary>
        ParameterProfileTransferred,
        /// <summary>
        /// Parameter Profile Updated
        /// </summary>
        ParameterProfileUpdated,
        /// <summary>
        /// Parameter Profile Versionc reated
        /// </summary>
        ParameterProfileVersionCreated,
        /// <summary>
        /// Reanalysis performed on parameter
        /// </summary>
        ParameterReanalysis,
        /// <summary>
        /// ScLoAdded sits between ParameterReanalysis and ParameterSpecACopied for the same reason
        /// as RqLoAdded: its number comes from this place, so it has to stay here to keep its
        /// value.
        /// </summary>
        ScLoAdded,
        /// <summary>
        /// Parameter Spec A Copied
        /// </summary>
        ParameterSpecACopied,
        /// <summary>
        /// Parameter Spec A Created
        /// </summary>
        ParameterSpecACreated,
        /// <summary>
        /// Parameter Spec A Updated
        /// </summary>
        ParameterSpecAUpdated,
        /// <summary>
        /// Parameter Spec B Copied
        /// </summary>
        ParameterSpecBCopied,
        /// <summary>
        /// Parameter Spec B Created
        /// </summary>
        ParameterSpecBCreated,
        /// <summary>
        /// Parameter Spec B Updated
        /// </summary>
        ParameterSpecBUpdated,
        /// <summary>
        /// Parameter Spec C Copied
        /// </summary>
        ParameterSpecCCopied,
        /// <summary>
        /// Parameter Spec C Created
        /// </summary>
        ParameterSpecCCreated,
        /// <summary>
        /// Parameter Spec Created
        /// </summary>
        ParameterSpecCreated,
        /// <summary>
        /// Parameter Spec C Updated
        /// </summary>
        ParameterSpecCUpdated,
        /// <summary>
        /// Parameter Spec Updated
        /// </summary>
        ParameterSpecUpdated,
        /// <summary>
        /// Parameter Spec Set Cell Updated
        /// </summary>
        ParameterSpecSetCellUpdated,
        /// <summary>
        /// Parameter Spec Set Cell Added
        /// </summary>
        ParameterSpecSetCellAdded,
        /// <summary>
        /// Parameter Spec Set Cell Removed
        /// </summary>
        ParameterSpecSetCellRemoved,
        /// <summary>
        /// Parameter Spec Set Row Removed
        /// </summary>
        ParameterSpecSetRowRemoved,
        /// <summary>
        /// Parameter Updated
        /// </summary>
        ParameterUpdated,
        /// <summary>
        /// Equipment Plant Assigned
        /// </summary>
        PlantAssigned,
        /// <summary>
        /// Equipment Plant Removed
        /// </summary>
        PlantRemoved,
        /// <summary>
        /// Plate Attribute Added
        /// </summary>
        PlateAttributeAdded,
        /// <summary>
        /// Plate Attribute Deleted
        /// </summary>
        PlateAttributeDeleted,
        /// <summary>
        /// Plate Attribute Updated
        /// </summary>
        PlateAttributeUpdated,
        /// <summary>
        /// Plate Created
        /// </summary>
        PlateCreated,
        /// <summary>
        /// Plate Info Card Added
        /// </summary>
        PlateInfoCardAdded,
        /// <summary>
        /// Plate Info Card Created
        /// </summary>
        PlateInfoCardCreated,
        /// <summary>
        /// Plate Info Card Updated
        /// </summary>
        PlateInfoCardUpdated,
        /// <summary>
        /// Plate Info Field Created
        /// </summary>
        PlateInfoFieldCreated,
        /// <summary>
        /// Plate Info Field Updated
        /// </summary>
        PlateInfoFieldUpdated,
        /// <summary>
        /// Plate Info Field Updated
        /// </summary>
        PlateInfoFieldUpdatedSimple,
        /// <summary>
        /// Plate Sample Removed
        /// </summary>
        PlateSampleRemoved,
        /// <summary>
        /// Plate Sample Assigned
        /// </summary>
        PlateSampleAssigned,
        /// <summary>
        /// Plate Request Assigned
        /// </summary>
        PlateRequestAssigned,
        /// <summary>
        /// Plate Updated
        /// </summary>
        PlateUpdated,
        /// <summary>
        /// Price Created
        /// </summary>
        PriceCreated,
        /// <summary>
        /// Price Detail Created
        /// </summary>
        PriceDetailCreated,
        /// <summary>
        /// Price Detail Deleted
        /// </summary>
        PriceDetailRemoved,
        /// <summary>
        /// Price Detail Updated
        /// </summary>
        PriceDetailUpdated,
        /// <summary>
        /// Price Updated
        /// </summary>
        PriceUpdated,
        /// <summary>
        /// Protocol Added
        /// </summary>
        ProtocolAdded,
        /// <summary>
        /// Protocol Attribute Added
        /// </summary>
        ProtocolAttributeAdded,
        /// <summary>
        /// Protocol Attribute Removed
        /// </summary>
        ProtocolAttributeRemoved,
        /// <summary>
        /// Protocol Attribute Updated
        /// </summary>
        ProtocolAttributeUpdated,
        /// <summary>
        /// Protocol Cell Infoprofile Added
        /// </summary>
        ProtocolCellInfoProfileAdded,
        /// <summary>
        /// Protocol Cell InfoProfile Deleted
        /// </summary>
        ProtocolCellInfoProfileDeleted,
        /// <summary>
        /// Protocol Cell InfoProfile Updated
        /// </summary>
        ProtocolCellInfoProfileUpdated,
        /// <summary>
        /// Protocol Cell Parameter Profile Added
        /// </summary>
        ProtocolCellParameterProfileAdded,
        /// <summary>
        /// Protocol Cell Parameter Profile Deleted
        /// </summary>
        ProtocolCellParameterProfileDeleted,
        /// <summary>
        /// Protocol Cell Parameter Profile Updated
        /// </summary>
        ProtocolCellParameterProfileUpdated,
        /// <summary>
        /// Protocol Cell Sample Type Profile Added
        /// </summary>
        ProtocolCellSampleTypeAdded,
        /// <summary>
        /// Protocol Cell Sample Type Profile Deleted
        /// </summary>
        ProtocolCellSampleTypeDeleted,
        /// <summary>
        /// Protocol Cell Sample Type Profile Updated
        /// </summary>
        ProtocolCellSampleTypeUpdated,
        /// <summary>
        /// Protocol Condition Sets Deleted
        /// </summary>
        ProtocolConditionSetsDeleted,
        /// <summary>
        /// Protocol InfoProfile Added
        /// </summary>
        ProtocolInfoProfileAdded,
        /// <summary>
        /// Protocol InfoProfile Deleted
        /// </summary>
        ProtocolInfoProfileDeleted,
        /// <summary>
        /// Protocol InfoProfile Updated
        /// </summary>
        ProtocolInfoProfileUpdated,
        /// <summary>
        /// Protocol Timepoint Added
        /// </summary>
        ProtocolTimePointAdded,
        /// <summary>
        /// Protocol Timepoint Deleted
        /// </summary>
        ProtocolTimePointDeleted,
        /// <summary>
        /// Protocol Timepoint Updated
        /// </summary>
        ProtocolTimePointUpdated,
        /// <summary>
        /// Protocol Updated
        /// </summary>
        ProtocolUpdated,
        /// <summary>
        /// Protocol Versionc reated
        /// </summary>
        ProtocolVersionCreated,
        /// <summary>
        /// From here down to WorksheetTypeInfoProfileUpdated, the members carry no summaries. Each
        /// one still takes a number from its position, one higher than the member above it.
        /// </summary>
        PtCellStAuAdded,
        PtCellStAuRemoved,
        PtCellStAuUpdated,
        /// <summary>
        /// The Regulation members come after the PtCellStAu trio and before the Request ones; keep
        /// this place to keep their numbers.
        /// </summary>
        RegulationCopied,
        RegulationCreated,
        RegulationUpdated,
        /// <summary>
        /// The Request members are in one fixed run; a new Request event added in the middle would
        /// renumber every later member, including all Sample, Specification, User and Workflow
        /// events.
        /// </summary>
        RequestAssignedToRequest,
        RequestAttributeAdded,
        RequestAttributeDeleted,
        RequestAttributeUpdated,
        RequestChildCreated,
        RequestClassCreated,
        RequestClassDeleted,
        RequestClassUpdated,
        RequestCopied,
        RequestCreated,
        RequestGroupKeyCreated,
        RequestGroupKeyDeleted,
        RequestGroupKeyUpdated,
        RequestInfoCardCreated,
        RequestInfoCardUpdated,
        RequestInfoFieldCreated,
        RequestInfoFieldUpdated,
        /// <summary>
        /// RequestInfoFieldUpdatedSimple is a member of its own, one higher than
        /// RequestInfoFieldUpdated, like the other Simple variants in this enum.
        /// </summary>
        RequestInfoFieldUpdatedSimple,
        RequestParameterGroupCreated,
        RequestPlanned,
        RequestSampleCreated,
        RequestTypeAttributeAdded,
        RequestTypeAttributeRemoved,
        RequestTypeAttributeUpdated,
        /// <summary>
        /// The RequestTypeChild entries sit between RequestTypeAttributeUpdated and
        /// RequestTypeCopied, so they are not in strict alphabetical order; their place sets their
        /// numbers.
        /// </summary>
        RequestTypeChildAdded,
        RequestTypeChildAttributeAdded,
        RequestTypeChildAttributeRemoved,
        RequestTypeChildAttributeUpdated,
        RequestTypeChildRemoved,
        RequestTypeChildUpdated,
        RequestTypeCopied,
        RequestTypeCreated,
        RequestTypeInfoProfileAdded,
        RequestTypeInfoProfileAttributeAdded,
        RequestTypeInfoProfileAttributeRemoved,
        RequestTypeInfoProfileAttributeUpdated,
        RequestTypeInfoProfileDeleted,
        RequestTypeInfoProfileUpdated,
        /// <summary>
        /// RequestTypeParameterProfileUpdated has no Added or Removed form in this enum; it is
        /// numbered next after RequestTypeInfoProfileUpdated.
        /// </summary>
        RequestTypeParameterProfileUpdated,
        RequestTypeSampleTypeAdded,
        RequestTypeSampleTypeAttributeAdded,
        RequestTypeSampleTypeAttributeRemoved,
        RequestTypeSampleTypeAttributeUpdated,
        RequestTypeSampleTypeRemoved,
        RequestTypeSampleTypeUpdated,
        RequestTypeTransferred,
        RequestTypeUpdated,
        RequestTypeVersionCreated,
        RequestUpdated,
        /// <summary>
        /// The WorksheetType members are listed here, ahead of the Sample members, not next to the
        /// Worksheet ones further down; they keep their numbers only while they stay in this place.
        /// </summary>
        WorksheetTypeAttributeAdded,
        WorksheetTypeAttributeRemoved,
        WorksheetTypeAttributeUpdated,
        WorksheetTypeCopied,
        WorksheetTypeCreated,
        WorksheetTypeTransferred,
        WorksheetTypeUpdated,
        WorksheetTypeVersionCreated,
        /// <summary>
        /// The WorksheetTypeInfoProfile members come after WorksheetTypeVersionCreated, not next to
        /// the WorksheetTypeInfoProfile text order; moving them would change their numbers.
        /// </summary>
        WorksheetTypeInfoProfileAdded,
        WorksheetTypeInfoProfileAttributeAdded,
        WorksheetTypeInfoProfileAttributeRemoved,
        WorksheetTypeInfoProfileAttributeUpdated,
        WorksheetTypeInfoProfileDeleted,
        /// <summary>
        /// SampleAssignedToRequest, the next member, is numbered one above this one.
        /// </summary>
        WorksheetTypeInfoProfileUpdated,
        /// <summary>
        /// Sample Assigned To Request.
        /// </summary>
        SampleAssignedToRequest,
        /// <summary>
        /// Sample Assigned To Sample.
        /// </summary>
        SampleAssignedToSample,
        /// <summary>
        /// Sample Attribute Added.
        /// </summary>
        SampleAttributeAdded,
        /// <summary>
        /// Sample Attribute Deleted.
        /// </summary>
        SampleAttributeDeleted,
        /// <summary>
        /// Sample Attribute Updated.
        /// </summary>
        SampleAttributeUpdated,
        /// <summary>
        /// SampleCopied has no summary and sits between SampleAttributeUpdated and SampleCreated;
        /// its position sets its number.
        /// </summary>
        SampleCopied,
        /// <summary>
        /// Sample Created.
        /// </summary>
        SampleCreated,
        /// <summary>
        /// Sample GroupKey Created.
        /// </summary>
        SampleGroupKeyCreated,
        /// <summary>
        /// Sample GroupKey Deleted.
        /// </summary>
        SampleGroupKeyDeleted,
        /// <summary>
        /// Sample GroupKey Updated.
        /// </summary>
        SampleGroupKeyUpdated,
        /// <summary>
        /// Sample InfoCard Created.
        /// </summary>
        SampleInfoCardCreated,
        /// <summary>
        /// Sample InfoCard Updated.
        /// </summary>
        SampleInfoCardUpdated,
        /// <summary>
        /// Sample InfoField Created.
        /// </summary>
        SampleInfoFieldCreated,
        /// <summary>
        /// Sample InfoField Updated.
        /// </summary>
        SampleInfoFieldUpdated,
        /// <summary>
        /// Sample InfoField Updated.
        /// </summary>
        SampleInfoFieldUpdatedSimple,
        /// <summary>
        /// Sample Initialized And Create Details.
        /// </summary>
        SampleInitAndCreateDetails,
        /// <summary>
        /// Sample Planned.
        /// </summary>
        SamplePlanned,
        /// <summary>
        /// Sample Removed From Sample.
        /// </summary>
        SampleRemovedFromSample,
        /// <summary>
        /// Sample Type Attribute Added.
        /// </summary>
        SampleTypeAttributeAdded,
        /// <summary>
        /// Sample Type Attribute Deleted.
        /// </summary>
        SampleTypeAttributeDeleted,
        /// <summary>
        /// Sample Type Attribute Updated.
        /// </summary>
        SampleTypeAttributeUpdated,
        /// <summary>
        /// Sample Type Copied.
        /// </summary>
        SampleTypeCopied,
        /// <summary>
        /// Sample Type Created.
        /// </summary>
        SampleTypeCreated,
        /// <summary>
        /// Sample Type Child Removed.
        /// </summary>
        SampleTypeChildRemoved,
        /// <summary>
        /// Sample Type Child Added.
        /// </summary>
        SampleTypeChildAdded,
        /// <summary>
        /// Sample Type Child Updated.
        /// </summary>
        SampleTypeChildUpdated,
        /// <summary>
        /// Sample Type GroupKey Created.
        /// </summary>
        SampleTypeGroupKeyCreated,
        /// <summary>
        /// Sample Type GroupKey Deleted.
        /// </summary>
        SampleTypeGroupKeyDeleted,
        /// <summary>
        /// Sample Type InfoProfile Added.
        /// </summary>
        SampleTypeInfoProfileAdded,
        /// <summary>
        /// Sample Type InfoProfile Attribute Added.
        /// </summary>
        SampleTypeInfoProfileAttributeAdded,
        /// <summary>
        /// Sample Type InfoProfile Attribute Removed.
        /// </summary>
        SampleTypeInfoProfileAttributeRemoved,
        /// <summary>
        /// Sample Type InfoProfile Attribute Updated.
        /// </summary>
        SampleTypeInfoProfileAttributeUpdated,
        /// <summary>
        /// Sample Type InfoProfile Deleted.
        /// </summary>
        SampleTypeInfoProfileDeleted,
        /// <summary>
        /// Sample Type InfoProfile Updated.
        /// </summary>
        SampleTypeInfoProfileUpdated,
        /// <summary>
        /// Sample Type ParameterProfile Added.
        /// </summary>
        SampleTypeParameterProfileAdded,
        /// <summary>
        /// Sample Type ParameterProfile Attribute Added.
        /// </summary>
        SampleTypeParameterProfileAttributeAdded,
        /// <summary>
        /// Sample Type ParameterProfile Attribute Removed.
        /// </summary>
        SampleTypeParameterProfileAttributeRemoved,
        /// <summary>
        /// Sample Type ParameterProfile Attribute Updated.
        /// </summary>
        SampleTypeParameterProfileAttributeUpdated,
        /// <summary>
        /// Sample Type ParameterProfile Deleted.
        /// </summary>
        SampleTypeParameterProfileDeleted,
        /// <summary>
        /// Sample Type ParameterProfile Updated.
        /// </summary>
        SampleTypeParameterProfileUpdated,
        /// <summary>
        /// Sample Type Transferred.
        /// </summary>
        SampleTypeTransferred,
        /// <summary>
        /// Sample Type Updated.
        /// </summary>
        SampleTypeUpdated,
        /// <summary>
        /// Sample Type Version Created.
        /// </summary>
        SampleTypeVersionCreated,
        /// <summary>
        /// Sample Updated.
        /// </summary>
        SampleUpdated,
        /// <summary>
        /// Scheduler Attribute Added.
        /// </summary>
        SchedulerAttributeAdded,
        /// <summary>
        /// Scheduler Attribute Deleted.
        /// </summary>
        SchedulerAttributeDeleted,
        /// <summary>
        /// Scheduler Attribute Updated.
        /// </summary>
        SchedulerAttributeUpdated,
        /// <summary>
        /// Sample Scheduler Event Deleted.
        /// </summary>
        SchedulerEventDeleted,
        /// <summary>
        /// Sample Scheduler Template Created.
        /// </summary>
        SchedulerTemplateCreated,
        /// <summary>
        /// Sample Scheduler Template Copied.
        /// </summary>
        SchedulerTemplateCopied,
        /// <summary>
        /// Sample Scheduler Template Versioncreated.
        /// </summary>
        SchedulerTemplateVersionCreated,
        /// <summary>
        /// Sample Scheduler Template Attribute Added.
        /// </summary>
        SchedulerTemplateAttributeAdded,
        /// <summary>
        /// Sample Scheduler Template Attribute Deleted.
        /// </summary>
        SchedulerTemplateAttributeDeleted,
        /// <summary>
        /// Sample Scheduler Template Attribute Updated.
        /// </summary>
        SchedulerTemplateAttributeUpdated,
        /// <summary>
        /// Sample Scheduler Template Transferred.
        /// </summary>
        SchedulerTemplateTransferred,
        /// <summary>
        /// Sample Scheduler Template Updated.
        /// </summary>
        SchedulerTemplateUpdated,
        /// <summary>
        /// Sample Scheduler Updated.
        /// </summary>
        SchedulerUpdated,
        /// <summary>
        /// Sample Scheduler Created.
        /// </summary>
        SchedulerCreated,
        /// <summary>
        /// Scheduler Event InfoField Created.
        /// </summary>
        SchedulerEventInfoFieldCreated,
        /// <summary>
        /// Scheduler Event InfoField Updated.
        /// </summary>
        SchedulerEventInfoFieldUpdated,
        /// <summary>
        /// Scheduler Event InfoField Updated.
        /// </summary>
        SchedulerEventInfoFieldUpdatedSimple,
        /// <summary>
        /// Scheduler Event InfoCard Created.
        /// </summary>
        SchedulerEventInfoCardCreated,
        /// <summary>
        /// Spec Component Allergen Added.
        /// </summary>
        SpecComponentAllergenAdded,
        /// <summary>
        /// Spec Component Allergen Deleted.
        /// </summary>
        SpecComponentAllergenDeleted,
        /// <summary>
        /// Spec Component Attribute Added.
        /// </summary>
        SpecComponentAttributeAdded,
        /// <summary>
        /// Spec Component Attribute Deleted.
        /// </summary>
        SpecComponentAttributeDeleted,
        /// <summary>
        /// Spec Component Attribute Updated.
        /// </summary>
        SpecComponentAttributeUpdated,
        /// <summary>
        /// Spec Component Copied.
        /// </summary>
        SpecComponentCopied,
        /// <summary>
        /// Spec Component Created.
        /// </summary>
        SpecComponentCreated,
        /// <summary>
        /// Spec Component Updated.
        /// </summary>
        SpecComponentUpdated,
        /// <summary>
        /// Spec Component Version Created.
        /// </summary>
        SpecComponentVersionCreated,
        /// <summary>
        /// Spec Component Synonym Added.
        /// </summary>
        SpecComponentSynonymAdded,
        /// <summary>
        /// Spec Component Synonym Deleted.
        /// </summary>
        SpecComponentSynonymDeleted,
        /// <summary>
        /// Specification Assigned To Request.
        /// </summary>
        SpecificationAssignedToRequest,
        /// <summary>
        /// Specification Assigned To Specification.
        /// </summary>
        SpecificationAssignedToSpecification,
        /// <summary>
        /// Specification Attribute Deleted.
        /// </summary>
        SpecificationAttributeDeleted,
        /// <summary>
        /// Specification Attribute Updated.
        /// </summary>
        SpecificationAttributeUpdated,
        /// <summary>
        /// Specification Attribute Added.
        /// </summary>
        SpecificationAttributeAdded,
        /// <summary>
        /// Specification Created.
        /// </summary>
        SpecificationCreated,
        /// <summary>
        /// Specification Frame Changed.
        /// </summary>
        SpecificationFrameChanged,
        /// <summary>
        /// Specification InfoCard Created.
        /// </summary>
        SpecificationInfoCardCreated,
        /// <summary>
        /// Specification InfoField Created.
        /// </summary>
        SpecificationInfoFieldCreated,
        /// <summary>
        /// Specification InfoField Updated.
        /// </summary>
        SpecificationInfoFieldUpdated,
        /// <summary>
        /// Specification InfoField Updated.
        /// </summary>
        SpecificationInfoFieldUpdatedSimple,
        /// <summary>
        /// Specification Rejected.
        /// </summary>
        SpecificationRejected,
        /// <summary>
        /// Specification Removed From Specification.
        /// </summary>
        SpecificationRemovedFromSpecification,
        /// <summary>
        /// Specification Status Changed Automatically.
        /// </summary>
        SpecificationStatusChangedAutomatically,
        /// <summary>
        /// Specification Type Transferred.
        /// </summary>
        SpecificationTypeTransferred,
        /// <summary>
        /// Specification UserApproval Added.
        /// </summary>
        SpecificationTypeUserApprovalAdded,
        /// <summary>
        /// Specification UserApproval Removed.
        /// </summary>
        SpecificationTypeUserApprovalRemoved,
        /// <summary>
        /// Specification UserProfileApproval Added.
        /// </summary>
        SpecificationTypeUserProfileApprovalAdded,
        /// <summary>
        /// Specification UserProfileApproval Removed.
        /// </summary>
        SpecificationTypeUserProfileApprovalRemoved,
        /// <summary>
        /// Specification UserApproval Added.
        /// </summary>
        SpecificationApprovalUserAdded,
        /// <summary>
        /// Specification UserProfileApproval Added.
        /// </summary>
        SpecificationApprovalUserProfileAdded,
        /// <summary>
        /// Specification UserProfileApproval Removed.
        /// </summary>
        SpecificationApprovalRemoved,
        /// <summary>
        /// Specification UserProfileApproval Updated.
        /// </summary>
        SpecificationApprovalUpdated,
        /// <summary>
        /// Spec Sets Initialized With Context Spec.
        /// </summary>
        SpecSetsInitializedWithContextSpec,
        /// <summary>
        /// Spec Sets Initialized With No Context Spec.
        /// </summary>
        SpecSetsInitializedWithNoContextSpec,
        /// <summary>
        /// Specifciation PED Maintainer.
        /// </summary>
        SpecPEDMaintainer,
        /// <summary>
        /// Specification Type Created.
        /// </summary>
        SpecificationTypeCreated,
        /// <summary>
        /// Specification Type Updated.
        /// </summary>
        SpecificationTypeUpdated,
        /// <summary>
        /// Specification Updated.
        /// </summary>
        SpecificationUpdated,
        /// <summary>
        /// Spreadsheet Cell Added.
        /// </summary>
        SpreadSheetCellAdded,
        /// <summary>
        /// Spreadsheet Cell Updated.
        /// </summary>
        SpreadSheetCellUpdated,
        /// <summary>
        /// Status Created.
        /// </summary>
        StatusCreated,
        /// <summary>
        /// Status Updated.
        /// </summary>
        StatusUpdated,
        /// <summary>
        /// Synonym Copied.
        /// </summary>
        SynonymCopied,
        /// <summary>
        /// Synonym Created.
        /// </summary>
        SynonymCreated,
        /// <summary>
        /// Synonym Updated.
        /// </summary>
        SynonymUpdated,
        /// <summary>
        /// Synonym Regulation Added.
        /// </summary>
        SynonymRegulationAdd,
        /// <summary>
        /// Synonym Regulation Removed.
        /// </summary>
        SynonymRegulationRemove,
        /// <summary>
        /// Task Copied.
        /// </summary>
        TaskCopied,
        /// <summary>
        /// Task Definition Created.
        /// </summary>
        TaskDefinitionCreated,
        /// <summary>
        /// Task Definition Transferred.
        /// </summary>
        TaskDefinitionTransferred,
        /// <summary>
        /// Task Definition Updated.
        /// </summary>
        TaskDefinitionUpdated,
        /// <summary>
        /// Task Definition Version Created.
        /// </summary>
        TaskDefVersionCreated,
        /// <summary>
        /// Task Key Created.
        /// </summary>
        TaskKeyCreated,
        /// <summary>
        /// Task Key Removed.
        /// </summary>
        TaskKeyRemoved,
        /// <summary>
        /// Task Key Updated.
        /// </summary>
        TaskKeyUpdated,
        /// <summary>
        /// Task User Preference Added.
        /// </summary>
        TaskPreferenceAdded,
        /// <summary>
        /// Task User Preference Removed.
        /// </summary>
        TaskPreferenceRemoved,
        /// <summary>
        /// Task Report Added.
        /// </summary>
        TaskReportAdded,
        /// <summary>
        /// Task Report Removed.
        /// </summary>
        TaskReportRemoved,
        /// <summary>
        /// Task User Preference Updated.
        /// </summary>
        TaskPreferenceUpdated,
        /// <summary>
        /// Training Added.
        /// </summary>
        TrainingAdded,
        /// <summary>
        /// Training Removed.
        /// </summary>
        TrainingRemoved,
        /// <summary>
        /// Training Updated.
        /// </summary>
        TrainingUpdated,
        /// <summary>
        /// User Attribute Added.
        /// </summary>
        UserAttributeAdded,
        /// <summary>
        /// User Attribute Removed.
        /// </summary>
        UserAttributeRemoved,
        /// <summary>
        /// User Attribute Updated.
        /// </summary>
        UserAttributeUpdated,
        /// <summary>
        /// User Competence Added.
        /// </summary>
        UserCompetenceAdded,
        /// <summary>
        /// User Competence Deleted.
        /// </summary>
        UserCompetenceDeleted,
        /// <summary>
        /// User Competence Updated.
        /// </summary>
        UserCompetenceUpdated,
        /// <summary>
        /// User Created.
        /// </summary>
        UserCreated,
        /// <summary>
        /// User Profile Attribute Added.
        /// </summary>
        UserProfileAttributeAdded,
        /// <summary>
        /// User Profile Attribute Removed.
        /// </summary>
        UserProfileAttributeRemoved,
        /// <summary>
        /// User Profile Attribute Updated.
        /// </summary>
        UserProfileAttributeUpdated,
        /// <summary>
        /// User Profile copied.
        /// </summary>
        UserProfileCopied,
        /// <summary>
        /// User Profile Created
        /// </summary>
        UserProfileCreated,
        /// <summary>
        /// User Profile FAR set
        /// </summary>
        UserProfileDeleteFar,
        /// <summary>
        /// User Profile FAR Granted
        /// </summary>
        UserProfileGrantFar,
        /// <summary>
        /// User Profile FAR Revoked
        /// </summary>
        UserProfileRevokeFar,
        /// <summary>
        /// User Profile Updated.
        /// </summary>
        UserProfileUpdated,
        /// <summary>
        /// User Profile User Added.
        /// </summary>
        UserProfileUserAdded,
        /// <summary>
        /// User Profile User Removed.
        /// </summary>
        UserProfileUserRemoved,
        /// <summary>
        /// User Updated.
        /// </summary>
        UserUpdated,
        /// <summary>
        /// ValueList Translation Added.
        /// </summary>
        ValueListTranslationAdded,
        /// <summary>
        /// ValueList Translation Updated.
        /// </summary>
        ValueListTranslationUpdated,
        /// <summary>
        /// ValueList Item Added.
        /// </summary>
        ValueListItemAdded,
        /// <summary>
        /// ValueList Item Updated.
        /// </summary>
        ValueListItemUpdated,
        /// <summary>
        /// Workflow Attribute Added.
        /// </summary>
        WorkflowAttributeAdded,
        /// <summary>
        /// Workflow Attribute Updated.
        /// </summary>
        WorkflowAttributeUpdated,
        /// <summary>
        /// Workflow Attribute Deleted.
        /// </summary>
        WorkflowAttributeDeleted,
        /// <summary>
        /// Workflow Created.
        /// </summary>
        WorkflowCreated,
        /// <summary>
        /// Workflow InfoCard Created.
        /// </summary>
        WorkflowInfoCardCreated,
        /// <summary>
        /// Workflow InfoField Created.
        /// </summary>
        WorkflowInfoFieldCreated,
        /// <summary>
        /// Workflow InfoField Definition Created.
        /// </summary>
        WorkflowInfoFieldDefCreated,
        /// <summary>
        /// Workflow InfoField Definition Updated.
        /// </summary>
        WorkflowInfoFieldDefUpdated,
        /// <summary>
        /// Workflow InfoField Updated.
        /// </summary>
        WorkflowInfoFieldUpdated,
        /// <summary>
        /// Workflow InfoField Updated.
        /// </summary>
        WorkflowInfoFieldUpdatedSimple,
        /// <summary>
        /// Workflow Reference Created.
        /// </summary>
        WorkflowReferenceCreated,
        /// <summary>
        /// Workflow Sample Assigned.
        /// </summary>
        WorkflowSampleAssigned,
        /// <summary>
        /// Workflow Template Attribute Added.
        /// </summary>
        WorkflowTemplateAttributeAdded,
        /// <summary>
        /// Workflow Template Attribute Removed.
        /// </summary>
        WorkflowTemplateAttributeRemoved,
        /// <summary>
        /// Workflow Template Attribute Updated.
        /// </summary>
        WorkflowTemplateAttributeUpdated,
        /// <summary>
        /// Workflow Template Copied.
        /// </summary>
        WorkflowTemplateCopied,
        /// <summary>
        /// Workflow Template Created.
        /// </summary>
        WorkflowTemplateCreated,
        /// <summary>
        /// Workflow Template Transferred.
        /// </summary>
        WorkflowTemplateTransferred,
        /// <summary>
        /// Workflow Template Updated.
        /// </summary>
        WorkflowTemplateUpdated,
        /// <summary>
        /// Workflow Template VersionCreated.
        /// </summary>
        WorkflowTemplateVersionCreated,
        /// <summary>
        /// Workflow Template InfoProfile Added.
        /// </summary>
        WorkflowTemplateInfoProfileAdded,
        /// <summary>
        /// Workflow Template InfoProfile Attribute Added.
        /// </summary>
        WorkflowTemplateInfoProfileAttributeAdded,
        /// <summary>
        /// Workflow Template InfoProfile Attribute Removed.
        /// </summary>
        WorkflowTemplateInfoProfileAttributeRemoved,
        /// <summary>
        /// Workflow Template InfoProfile Attribute Updated.
        /// </summary>
        WorkflowTemplateInfoProfileAttributeUpdated,
        /// <summary>
        /// Workflow Template InfoProfile Deleted.
        /// </summary>
        WorkflowTemplateInfoProfileDeleted,
        /// <summary>
        /// Workflow Template InfoProfile Updated.
        /// </summary>
        WorkflowTemplateInfoProfileUpdated,
        /// <summary>
        /// Workflow Updated.
        /// </summary>
        WorkflowUpdated,
        /// <summary>
        /// Worksheet Attribute Added.
        /// </summary>
        WorksheetAttributeAdded,
        /// <summary>
        /// Worksheet Attribute Deleted.
        /// </summary>
        WorksheetAttributeDeleted,
        /// <summary>
        /// Worksheet Attribute Updated.
        /// </summary>
        WorksheetAttributeUpdated,
        /// <summary>
        /// Worksheet Created.
        /// </summary>
        WorksheetCreated,
        /// <summary>
        /// Worksheet InfoCard Added.
        /// </summary>
        WorksheetInfoCardAdded,
        /// <summary>
        /// Worksheet InfoCard Created.
        /// </summary>
        WorksheetInfoCardCreated,
        /// <summary>
        /// Worksheet InfoCard Updated.
        /// </summary>
        WorksheetInfoCardUpdated,
        /// <summary>
        /// Worksheet InfoField Created.
        /// </summary>
        WorksheetInfoFieldCreated,
        /// <summary>
        /// Worksheet InfoField Updated.
        /// </summary>
        WorksheetInfoFieldUpdated,
        /// <summary>
        /// Worksheet InfoField Updated.
        /// </summary>
        WorksheetInfoFieldUpdatedSimple,
        /// <summary>
        /// Method Assignment For Worksheet
        /// </summary>
        WorksheetMethodDeleted,
        /// <summary>
        /// Sample Assignment For Worksheet
        /// </summary>
        WorksheetSampleDeleted,
        /// <summary>
        /// Worksheet Row Added.
        /// </summary>
        WorkSheetRowAdded,
        /// <summary>
        /// Worksheet Row Deleted.
        /// </summary>
        WorksheetRowDeleted,
        /// <summary>
        /// Worksheet Transferred.
        /// </summary>
        WorksheetTransferred,
        /// <summary>
        /// Worksheet Updated.
        /// </summary>
        WorksheetUpdated,
        /// <summary>
        /// Worksheet Type Row Deleted.
        /// </summary>
        WorkSheetTypeRowDeleted,
        /// <summary>
        /// Worksheet Sample Type Row Deleted.
        /// </summary>
        WorkSheetTypeRowDeletedSample,
        /// <summary>
        /// Worksheet Sample Type Row Added.
        /// </summary>
        WorkSheetTypeRowAddedSample,
        /// <summary>
        /// Worksheet Sample Type Row Updated.
        /// </summary>
        WorkSheetTypeRowUpdatedSample,
        /// <summary>
        /// Worksheet Type Row Added.
        /// </summary>
        WorkSheetTypeRowAdded,
        /// <summary>
        /// Worksheet Type Row Updated.
        /// </summary>
        WorkSheetTypeRowUpdated,
        /// <summary>
        /// WorkspaceAdded.
        /// </summary>
        WorkspaceAdded,
        /// <summary>
        /// Workspace Attribute Added.
        /// </summary>
        WorkspaceAttributeAdded,
        /// <summary>
        /// Workspace Attribute Deleted.
        /// </summary>
        WorkspaceAttributeDeleted,
        /// <summary>
        /// Workspace Attribute Updated.
        /// </summary>
        WorkspaceAttributeUpdated,
        /// <summary>
        /// Workspace Updated.
        /// </summary>
        WorkspaceUpdated,
        /// <summary>
        /// Location Link Added.
        /// </summary>
        LocationLinkAdded,
        /// <summary>
        /// The Modified and Deleted forms follow LocationLinkAdded directly and take the next two
        /// numbers.
        /// </summary>
        LocationLinkModified,
        /// <summary>
        /// The Event Template members come right after this one and take their numbers from here
        /// on, in the order listed.
        /// </summary>
        LocationLinkDeleted,
        /// <summary>
        /// Event Template Attribute Updated.
        /// </summary>
        EventTemplateAttributeUpdated,
        /// <summary>
        /// Event Template Attribute Added.
        /// </summary>
        EventTemplateAttributeAdded,
        /// <summary>
        /// Event Template Attribute Deleted.
        /// </summary>
        EventTemplateAttributeDeleted,
        /// <summary>
        /// Event Template Updated.
        /// </summary>
        EventTemplateUpdated,
        /// <summary>
        /// Event Template Added.
        /// </summary>
        EventTemplateAdded,
        /// <summary>
        /// Event Template Deleted
        /// </summary>
        EventTemplateDeleted,
        /// <summary>
        /// Event Template Created
        /// </summary>
        EventTemplateCreated,
        /// <summary>
        /// Event Template Copied
        /// </summary>
        EventTemplateCopied,
        /// <summary>
        /// Event Template VersionCreated
        /// </summary>
        EventTemplateVersionCreated,
        /// <summary>
        /// Event Template Transferred
        /// </summary>
        EventTemplateTransferred,
        /// <summary>
        /// Scheduler Event Updated.
        /// </summary>
        SchedulerEventUpdated,
        /// <summary>
        /// Scheduler Template EventTemplate Added.
        /// </summary>
        SchedulerTemplateEventTemplateAdded,
        /// <summary>
        /// Scheduler Template EventTemplate Deleted.
        /// </summary>
        SchedulerTemplateEventTemplateDeleted,
        /// <summary>
        /// Scheduler Template EventTemplate Updated.
        /// </summary>
        SchedulerTemplateEventTemplateUpdated,
        /// <summary>
        /// Translation Added in Wizard.
        /// </summary>
        TranslationAdded,
        /// <summary>
        /// Translation Updated in Wizard.
        /// </summary>
        TranslationUpdated,
        /// <summary>
        /// Client Registered on RVDataSet. RVDataSet is async, so registered clients don't receive data realtime.
        /// </summary>
        ClientRegistered,
        /// <summary>
        /// Client Unregistered on RVDataSet
        /// </summary>
        ClientUnregistered,
        /// <summary>
        /// Workspace ItemAdded, context is not invoked
        /// </summary>
        WorkspaceItemAdded,
        /// <summary>
        /// Workspace ItemRemove, context is not invoked
        /// </summary>
        WorkspaceItemRemoved,
        /// <summary>
        /// Workspace ItemAdded
        /// </summary>
        WorkspaceItemAddedContext,
        /// <summary>
        /// Workspace ItemRemove
        /// </summary>
        WorkspaceItemRemovedContext,
        /// <summary>
        /// Context SampleType PPAM ParameterProfile Added</summary>
        SampleTypeParameterProfileAddedContext,
        /// <summary>
        /// Context SampleType PPAM ParameterProfile Deleted</summary>
        SampleTypeParameterProfileDeletedContext,
        /// <summary>
        /// Context SampleType PPAM ParameterProfile Updated
        /// </summary>
        SampleTypeParameterProfileUpdatedContext,
        /// <summary>
        /// Well type created.
        /// </summary>
        WellTypeCreated,
        /// <summary>
        /// Well type copied.
        /// </summary>
        WellTypeCopied,
        /// <summary>
        /// Well type updated.
        /// </summary>
        WellTypeUpdated,
        /// <summary>
        /// Location Info Imported From ERP.
        /// </summary>
        LocationImportedFromERP,
        /// <summary>
        /// Unit Created.
        /// </summary>
        UnitCreated,

        /// <summary>
        /// Unit Updated.
        /// </summary>
        UnitUpdated,
        /// <summary>
        /// Specification description is updated for eq with non elrivel material
        /// </summary>
        SpecificationDescriptionUpdatedNonELRIVELMaterial,
        /// <summary>
        /// The codes the event manager (011) writes.
        /// </summary>
        Default,
        EventManager,
        LifeCyclePromoted,
        Lifecycle,
        NotSet,
        ParameterDataChanged,
        Plate,
        SIGNAL_R_SIGN_IN,
        SIGNAL_R_SIGN_OUT,
        STATUS_CHANGED,
        SampleChange,
        SchedulerEvent,
        SpecificationInfoCardDeleted,
        WorkflowStateChanged,

        // Codes the model entities (008) record as WHAT.
        _Do,
        A,
        AC_No_Navigation,
        ACTIVATE,
        Active,
        Add,
        AddNewEntityVersion,
        AllWhat,
        alt,
        ANONYMOUS,
        Anything,
        ApprovalObject,
        AtomicValue_namespace_set,
        AttributeValue,
        AU_HISTORY_ON,
        AUDIT_VALUE_INIT,
        AUDITOR_NAME,
        Auditoria,
        BOM_CLONE,
        Bypass,
        Call_SC_Object,
        CELL_CHANGE_VALUE,
        CellReview,
        CHANGEACCESSCONTROL,
        CL_LANG_chng,
        CLASS,
        COMPUTED_VALUE,
        CONFIGURATION,
        Create,
        CREATED,
        D,
        DA,
        DataIdChanged,
        DataVersion,
        Deactivate,
        DefinizioneII,
        DeInsert,
        DELETE,
        DELETED,
        DELETED_BY_EVENT,
        DeleteFJ,
        DerivedValue,
        Description,
        DSP_TITLE,
        Dummy,
        DV,
        DvIeEIsUpdatedViaICE,
        E3TI_Comments,
        EDIT_ITEM,
        Editing,
        empty,
        Entity_created,
        ENTITY_DETAILS_NEW,
        ENTITY_INSERTED,
        ENTITY_STRUCTURE,
        EntityCreated,
        EquipmentSerialNumber,
        EV_DETAILS,
        EVENT,
        ExecuteWorkflow,
        FE_PRODUCT,
        FromParent_ROUND_TRIP,
        Grid,
        GRP,
        Habanero,
        Header,
        Historical,
        History,
        HistoryRemoval,
        HST_NEWHISTORY_MARKER,
        IC_EVENT_MEMBER,
        ICDCreation,
        IGNORE_TR_SEQ,
        In_Process,
        INITIAL,
        Insert,
        IntegratedView,
        IP_DESCRIPTION,
        IpAu,
        IS_NOT_AVL_OR_DELETED,
        Keep,
        L_AUDIT_PREFERENCES,
        LANG_Update_Lang,
        LayoutPrefs,
        LC_RELATED,
        LearningObjectTrans,
        Lifecycle_plan,
        LifeCycleChange,
        LifeCycleDeleteSession,
        M_ALB_NA,
        ModuleName,
        New,
        NEW_CHAPTER,
        NEW_OBJECT,
        NOCHANGE,
        Node,
        NONE,
        NORMALIZE_VIOLATION,
        NOT_DEFINED,
        NOT_ENTERED_WHAT_VALUE,
        ntv_db_saveCell,
        Object,
        OBJECT_DELETE,
        ObjectDeleted,
        ONLY_VERSION_COMPARISION,
        OnNotStarted,
        OperationS3DataMigration,
        OVERDUE_CORRECTIVE,
        PDM_DISABLE,
        PerformRollback,
        Planning,
        POINT,
        PP_ADDPARAMETERSPECIFICATION,
        Propagated,
        PROPERTY_VALUE,
        Propose,
        PROTECTED,
        RECALCULATION_OF_LIFECYCLE_NEEDED,
        RecordSaved,
        RedoCrudOperation,
        REF_CREATE,
        RELATION_ADDED,
        Release,
        REMOVED,
        Restricted,
        RESULT_ALL,
        RND_ID,
        RnDLanguageChange,
        RNDV_BOM_HEADER_LANG,
        RNDV_FM_COMP,
        RnDv_LC_LC_TYPE,
        RNDV_WT_AU_LANG,
        RNDV_WT_IP_AU_LANG,
        RNDV_WT_LANG,
        RndvAuLng,
        RNDVFMMATPRICE,
        RndVmGetProjects,
        RndvMt,
        RndvRq_AccessChanged,
        RowNotSaved,
        RT_IP,
        SaveHistory,
        SC,
        SecondaryKeyUpdateDummy,
        SELECT,
        show_all_reference_attributes_in_wide_format,
        Skip,
        SNAPSHOT,
        SP_II,
        Specifier,
        SpreadSheetChanged,
        SPSoTempProc,
        SQL_Update,
        SQLVALUE,
        ST,
        StatsSpreadSheet,
        SUBMIT,
        Subprocess,
        SYSTEM,
        SystemDelete,
        THIS_ENTITY,
        THIS_IS_PLACEHOLDER_ONLY,
        Topic,
        TR_VERB_SCOPE,
        TRANSLATE,
        TranslateVariable,
        UMA_V_PARENT_ATTRIBUTE,
        Unchanged,
        UNDEFINED,
        Unknown,
        UnSubscription,
        UPDATED,
        UpsertAuItem,
        vARIANT,
        Version,
        VersionCreated,
        VirtualEntityDeleted,
        VS_RNDINFOEX,
        WfScDescription,
        WH_CREA,
        What_Attr_Spec,
        WHAT_BTCH_DELETE,
        Working_Type,
        WOVU,
        WS_VALIDATION_RESULT,
        X,
        ВнешнОбъем,
        外箱側標,

        // Codes the business layer (016) records as WHAT.
        /// <summary>
        /// AA Api
        /// </summary>
        AAApi,
        /// <summary>
        /// AA Api Remove
        /// </summary>
        AAApiRemove,
        /// <summary>
        /// AA Api Update
        /// </summary>
        AAApiUpdate,
        /// <summary>
        /// Adapter Changed
        /// </summary>
        AdapterChanged,
        /// <summary>
        /// Add Own Task
        /// </summary>
        Add_OwnTask,
        /// <summary>
        /// Added
        /// </summary>
        Added,
        /// <summary>
        /// Added746
        /// </summary>
        Added746,
        /// <summary>
        /// Added748
        /// </summary>
        Added748,
        /// <summary>
        /// Added New Preferences
        /// </summary>
        AddedNewPreferences,
        /// <summary>
        /// Add Edsc
        /// </summary>
        AddEDSC,
        /// <summary>
        /// Add Info Card Manually
        /// </summary>
        AddInfoCardManually,
        /// <summary>
        /// Add Infofield
        /// </summary>
        AddInfofield,
        /// <summary>
        /// Add Info Field Definition
        /// </summary>
        AddInfoFieldDefinition,
        /// <summary>
        /// Add Infofield From Base Version
        /// </summary>
        AddInfofieldFromBaseVersion,
        /// <summary>
        /// Add Info Field Manually
        /// </summary>
        AddInfoFieldManually,
        /// <summary>
        /// Add Link To Equip
        /// </summary>
        AddLinkToEquip,
        /// <summary>
        /// Add Manual Info Card
        /// </summary>
        AddManualInfoCard,
        /// <summary>
        /// Add Pp Au
        /// </summary>
        AddPpAu,
        /// <summary>
        /// Add R Tto ST Attribute
        /// </summary>
        AddRTtoSTAttribute,
        /// <summary>
        /// Adds
        /// </summary>
        Adds,
        /// <summary>
        /// Add Sample Parameter Group Attribute
        /// </summary>
        AddSampleParameterGroupAttribute,
        /// <summary>
        /// Add Sample Template Parameter
        /// </summary>
        AddSampleTemplateParameter,
        /// <summary>
        /// Add Similar Edsc
        /// </summary>
        AddSIMILAR_EDSC,
        /// <summary>
        /// Add To Collection
        /// </summary>
        AddToCollection,
        /// <summary>
        /// Add User Profile Overriden Functional Access Rights Entity
        /// </summary>
        AddUserProfileOverridenFunctionalAccessRightsEntity,
        /// <summary>
        /// Allergen Added
        /// </summary>
        AllergenAdded,
        /// <summary>
        /// Allergen Removed
        /// </summary>
        AllergenRemoved,
        /// <summary>
        /// Approval Terminated
        /// </summary>
        APPROVAL_TERMINATED,
        /// <summary>
        /// Approve
        /// </summary>
        APPROVE,
        /// <summary>
        /// Approver Approved
        /// </summary>
        APPROVER_APPROVED,
        /// <summary>
        /// Approver Pending
        /// </summary>
        APPROVER_PENDING,
        /// <summary>
        /// Approver Signed
        /// </summary>
        APPROVER_SIGNED,
        /// <summary>
        /// Assigned Document To Info Field
        /// </summary>
        AssignedDocumentToInfoField,
        /// <summary>
        /// Assigned Document To Info Field For Req
        /// </summary>
        AssignedDocumentToInfoFieldForReq,
        /// <summary>
        /// Assigned Info Field To Info Card
        /// </summary>
        AssignedInfoFieldToInfoCard,
        /// <summary>
        /// Assigned Sample Was Removed
        /// </summary>
        AssignedSampleWasRemoved,
        /// <summary>
        /// Assign Sample Attribute
        /// </summary>
        AssignSampleAttribute,
        /// <summary>
        /// Attached Document To Info Field
        /// </summary>
        AttachedDocumentToInfoField,
        /// <summary>
        /// Attrib Edit No Retro
        /// </summary>
        AttribEditNoRetro,
        /// <summary>
        /// Attribute Value Entered
        /// </summary>
        ATTRIBUTE_VALUE_ENTERED,
        /// <summary>
        /// Attribute Added
        /// </summary>
        AttributeAdded,
        /// <summary>
        /// Attribute Assigned
        /// </summary>
        AttributeAssigned,
        /// <summary>
        /// Attribute Deleted
        /// </summary>
        AttributeDeleted,
        /// <summary>
        /// Attribute Document Added
        /// </summary>
        AttributeDocumentAdded,
        /// <summary>
        /// Au74
        /// </summary>
        AU74,
        /// <summary>
        /// Au75
        /// </summary>
        AU75,
        /// <summary>
        /// Audit State RTR Added
        /// </summary>
        AuditState_RTR_ADDED,
        /// <summary>
        /// Audit State RTR Deleted
        /// </summary>
        AuditState_RTR_DELETED,
        /// <summary>
        /// Audit State RTR Updated
        /// </summary>
        AuditState_RTR_UPDATED,
        /// <summary>
        /// Auto Cre Ic828
        /// </summary>
        AutoCreIc828,
        /// <summary>
        /// Body Plan Attribute Added
        /// </summary>
        BodyPlanAttributeAdded,
        /// <summary>
        /// Body Plan Attribute Deleted
        /// </summary>
        BodyPlanAttributeDeleted,
        /// <summary>
        /// Body Plan Attribute Updated
        /// </summary>
        BodyPlanAttributeUpdated,
        /// <summary>
        /// But704
        /// </summary>
        But704,
        /// <summary>
        /// But712
        /// </summary>
        But712,
        /// <summary>
        /// But727
        /// </summary>
        But727,
        /// <summary>
        /// Calculated
        /// </summary>
        CALCULATED,
        /// <summary>
        /// Card Class Info Field Dc Config
        /// </summary>
        CardClassInfoFieldDcConfig,
        /// <summary>
        /// Change
        /// </summary>
        Change,
        /// <summary>
        /// Changed
        /// </summary>
        Changed,
        /// <summary>
        /// Change Key
        /// </summary>
        ChangeKey,
        /// <summary>
        /// Changes In Preferences
        /// </summary>
        ChangesInPreferences,
        /// <summary>
        /// Copy
        /// </summary>
        COPY,
        /// <summary>
        /// Copy Document
        /// </summary>
        CopyDocument,
        /// <summary>
        /// Copy Of Parameter
        /// </summary>
        CopyOfParameter,
        /// <summary>
        /// Copy Sample cs Sppa
        /// </summary>
        CopySample_csSPPA,
        /// <summary>
        /// Copy Sample cs Sppb
        /// </summary>
        CopySample_csSPPB,
        /// <summary>
        /// Copy Sample cs Sppc
        /// </summary>
        CopySample_csSPPC,
        /// <summary>
        /// Create Attribute Assignment to Worksheet
        /// </summary>
        Create_Attribute_Assignment_to_Worksheet,
        /// <summary>
        /// Created From Request
        /// </summary>
        CreatedFromRequest,
        /// <summary>
        /// Created New Version
        /// </summary>
        CreatedNewVersion,
        /// <summary>
        /// Create From Technology Support
        /// </summary>
        CreateFromTechnologySupport,
        /// <summary>
        /// Create Info C Attribution
        /// </summary>
        CreateInfoCAttribution,
        /// <summary>
        /// Createitem
        /// </summary>
        CREATEITEM,
        /// <summary>
        /// Createnewattributeversion
        /// </summary>
        CREATENEWATTRIBUTEVERSION,
        /// <summary>
        /// Createnewversion
        /// </summary>
        CREATENEWVERSION,
        /// <summary>
        /// Create New Versionof Infofield
        /// </summary>
        CreateNewVersionofInfofield,
        /// <summary>
        /// Create New Wt Version
        /// </summary>
        CreateNewWtVersion,
        /// <summary>
        /// Create Relation
        /// </summary>
        CreateRelation,
        /// <summary>
        /// Create Spec For LO Parameter cs Sppa
        /// </summary>
        CreateSpecForLOParameter_csSPPA,
        /// <summary>
        /// Create Spec For LO Parameter cs Sppb
        /// </summary>
        CreateSpecForLOParameter_csSPPB,
        /// <summary>
        /// Create Spec For LO Parameter cs Sppc
        /// </summary>
        CreateSpecForLOParameter_csSPPC,
        /// <summary>
        /// Create Wt Record
        /// </summary>
        CreateWtRecord,
        /// <summary>
        /// Creation
        /// </summary>
        CREATION,
        /// <summary>
        /// Ct Add
        /// </summary>
        CtAdd,
        /// <summary>
        /// Ct Changed
        /// </summary>
        CtChanged,
        /// <summary>
        /// Ct Delete
        /// </summary>
        CtDelete,
        /// <summary>
        /// Ct Result
        /// </summary>
        CtResult,
        /// <summary>
        /// Custom Attribute Added
        /// </summary>
        customAttributeAdded,
        /// <summary>
        /// Custom Attribute Deleted
        /// </summary>
        customAttributeDeleted,
        /// <summary>
        /// Db What Add Simple
        /// </summary>
        DbWhatAddSimple,
        /// <summary>
        /// Db What Delete Simple
        /// </summary>
        DbWhatDeleteSimple,
        /// <summary>
        /// Db What Modify Row Id And Aux
        /// </summary>
        DbWhatModifyRowIdAndAux,
        /// <summary>
        /// Dc
        /// </summary>
        Dc,
        /// <summary>
        /// Definition Created
        /// </summary>
        DefinitionCreated,
        /// <summary>
        /// DEL
        /// </summary>
        DEL,
        /// <summary>
        /// IN: a row inserted (016 TaskDefinitionDetails writes it beside DEL and UPD)
        /// </summary>
        IN,
        /// <summary>
        /// Delete 001
        /// </summary>
        DELETE_001,
        /// <summary>
        /// Delete Attribute Assignment to Worksheet
        /// </summary>
        Delete_Attribute_Assignment_to_Worksheet,
        /// <summary>
        /// Delete Eqdet
        /// </summary>
        DELETE_EQDET,
        /// <summary>
        /// Delete Request Template Request Template
        /// </summary>
        Delete_RequestTemplateRequestTemplate,
        /// <summary>
        /// Delete Cy Au Attribute
        /// </summary>
        DeleteCyAu_Attribute,
        /// <summary>
        /// Deleted Document From Info Field
        /// </summary>
        DeletedDocumentFromInfoField,
        /// <summary>
        /// Deleted From Technology Support
        /// </summary>
        DeletedFromTechnologySupport,
        /// <summary>
        /// Deleted GUI
        /// </summary>
        DeletedGUI,
        /// <summary>
        /// Deleted TAC
        /// </summary>
        DeletedTAC,
        /// <summary>
        /// Delete Info C Attribution
        /// </summary>
        DeleteInfoCAttribution,
        /// <summary>
        /// Delete Info Field Definition Definition PBS
        /// </summary>
        DeleteInfoFieldDefinitionDefinitionPBS,
        /// <summary>
        /// Deletelink
        /// </summary>
        DELETELINK,
        /// <summary>
        /// Delete Pp Au
        /// </summary>
        DeletePpAu,
        /// <summary>
        /// Delete Relation
        /// </summary>
        DeleteRelation,
        /// <summary>
        /// Delete R Tto ST Attribute
        /// </summary>
        DeleteRTtoSTAttribute,
        /// <summary>
        /// Delete Sample Parameter Group Attribute
        /// </summary>
        DeleteSampleParameterGroupAttribute,
        /// <summary>
        /// Delete Sample Template Parameter
        /// </summary>
        DeleteSampleTemplateParameter,
        /// <summary>
        /// Document Assigned TO Spec Infofield
        /// </summary>
        DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD,
        /// <summary>
        /// Document Assigned TO Spec Infofield Deleted
        /// </summary>
        DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD_DELETED,
        /// <summary>
        /// Document Assigned TO Spec Infofield Updated
        /// </summary>
        DOCUMENT_ASSIGNED_TO_SPEC_INFOFIELD_UPDATED,
        /// <summary>
        /// Document Created FOR Infofield
        /// </summary>
        DOCUMENT_CREATED_FOR_INFOFIELD,
        /// <summary>
        /// Document Downloaded From Method Cell Preview
        /// </summary>
        DocumentDownloadedFromMethodCellPreview,
        /// <summary>
        /// Document Download From Me Cell Event Added
        /// </summary>
        DocumentDownloadFromMeCellEventAdded,
        /// <summary>
        /// Document Download From Me Cell Preview Event Added
        /// </summary>
        DocumentDownloadFromMeCellPreviewEventAdded,
        /// <summary>
        /// Document Download From Plant II Event Added
        /// </summary>
        DocumentDownloadFromPlantIIEventAdded,
        /// <summary>
        /// Document Download From Request II Event Added
        /// </summary>
        DocumentDownloadFromRequestIIEventAdded,
        /// <summary>
        /// Document Download From Sample II Event Added
        /// </summary>
        DocumentDownloadFromSampleIIEventAdded,
        /// <summary>
        /// Document Download From Schedule II Event Added
        /// </summary>
        DocumentDownloadFromScheduleIIEventAdded,
        /// <summary>
        /// Document Download From Storage Document II Event Added
        /// </summary>
        DocumentDownloadFromStorageDocumentIIEventAdded,
        /// <summary>
        /// Document Download From Study II Event Added
        /// </summary>
        DocumentDownloadFromStudyIIEventAdded,
        /// <summary>
        /// Document Download From Workflow II Event Added
        /// </summary>
        DocumentDownloadFromWorkflowIIEventAdded,
        /// <summary>
        /// Document Template Version Changed
        /// </summary>
        DocumentTemplateVersionChanged,
        /// <summary>
        /// Done Relation Create
        /// </summary>
        DoneRelationCreate,
        /// <summary>
        /// Done Relation Delete
        /// </summary>
        DoneRelationDelete,
        /// <summary>
        /// Done Relation Delete Create
        /// </summary>
        DoneRelationDeleteCreate,
        /// <summary>
        /// Downloaded
        /// </summary>
        Downloaded,
        /// <summary>
        /// Downloaded From II
        /// </summary>
        DownloadedFromII,
        /// <summary>
        /// EC
        /// </summary>
        EC,
        /// <summary>
        /// Edit
        /// </summary>
        Edit,
        /// <summary>
        /// Edit Attribute Assignment to Worksheet
        /// </summary>
        Edit_Attribute_Assignment_to_Worksheet,
        /// <summary>
        /// Edit Customer Task
        /// </summary>
        Edit_CustomerTask,
        /// <summary>
        /// Edit Own Task
        /// </summary>
        Edit_OwnTask,
        /// <summary>
        /// Edited
        /// </summary>
        Edited,
        /// <summary>
        /// Edit Sample Attribute Value
        /// </summary>
        EditSampleAttributeValue,
        /// <summary>
        /// Edit Spec For LO Parameter cs Sppa
        /// </summary>
        EditSpecForLOParameter_csSPPA,
        /// <summary>
        /// Edit Spec For LO Parameter cs Sppb
        /// </summary>
        EditSpecForLOParameter_csSPPB,
        /// <summary>
        /// Edit Spec For LO Parameter cs Sppc
        /// </summary>
        EditSpecForLOParameter_csSPPC,
        /// <summary>
        /// Elec Sig Verified
        /// </summary>
        ElecSigVerified,
        /// <summary>
        /// Entities Translations Created
        /// </summary>
        EntitiesTranslationsCreated,
        /// <summary>
        /// Entities Translations Updated
        /// </summary>
        EntitiesTranslationsUpdated,
        /// <summary>
        /// EQ Attribut
        /// </summary>
        EQ_ATTRIBUT,
        /// <summary>
        /// EQ Attribut NEW
        /// </summary>
        EQ_ATTRIBUT_NEW,
        /// <summary>
        /// EQ Attribut Remove
        /// </summary>
        EQ_ATTRIBUT_REMOVE,
        /// <summary>
        /// Equipment Intervention Periodic Testing Invalidated
        /// </summary>
        EquipmentInterventionPeriodicTestingInvalidated,
        /// <summary>
        /// Equipment Intervention Periodic Testing Modified And Invalidated
        /// </summary>
        EquipmentInterventionPeriodicTestingModifiedAndInvalidated,
        /// <summary>
        /// Equipment Intervention Periodic Testing Modified And Validated
        /// </summary>
        EquipmentInterventionPeriodicTestingModifiedAndValidated,
        /// <summary>
        /// Equipment Intervention Periodic Testing Validated
        /// </summary>
        EquipmentInterventionPeriodicTestingValidated,
        /// <summary>
        /// Equipment Intervention Sample Created
        /// </summary>
        EquipmentInterventionSampleCreated,
        /// <summary>
        /// Equipment Intervention Scheduled By Scheduler
        /// </summary>
        EquipmentInterventionScheduledByScheduler,
        /// <summary>
        /// Equipment MR Added
        /// </summary>
        EquipmentMRAdded,
        /// <summary>
        /// Equipment MR Deleted
        /// </summary>
        EquipmentMRDeleted,
        /// <summary>
        /// Equipment MR Updated
        /// </summary>
        EquipmentMRUpdated,
        /// <summary>
        /// Equipment Type Delete
        /// </summary>
        EquipmentTypeDelete,
        /// <summary>
        /// ES
        /// </summary>
        ES,
        /// <summary>
        /// Event II Document Attached
        /// </summary>
        EventIIDocumentAttached,
        /// <summary>
        /// Event II Document Lost
        /// </summary>
        EventIIDocumentLost,
        /// <summary>
        /// Event Iiurl Attached
        /// </summary>
        EventIIURLAttached,
        /// <summary>
        /// Event Lcurl Attached
        /// </summary>
        EventLCURLAttached,
        /// <summary>
        /// Event Rn D Ii Created
        /// </summary>
        EventRnDIiCreated,
        /// <summary>
        /// Event Rn D Ii Updated
        /// </summary>
        EventRnDIiUpdated,
        /// <summary>
        /// Event Rn D Mtrx Ii Updated
        /// </summary>
        EventRnDMtrxIiUpdated,
        /// <summary>
        /// Event Template Properties
        /// </summary>
        EventTemplateProperties,
        /// <summary>
        /// Exec Start Date
        /// </summary>
        EXEC_START_DATE,
        /// <summary>
        /// Frame Info Profile
        /// </summary>
        FrameInfoProfile,
        /// <summary>
        /// HDR ADD
        /// </summary>
        HDR_ADD,
        /// <summary>
        /// HDR DEL NCA
        /// </summary>
        HDR_DEL_NCA,
        /// <summary>
        /// HDR UPD
        /// </summary>
        HDR_UPD,
        /// <summary>
        /// I18n218
        /// </summary>
        i18n218,
        /// <summary>
        /// I18n332
        /// </summary>
        i18n332,
        /// <summary>
        /// I18n339
        /// </summary>
        i18n339,
        /// <summary>
        /// I18n375
        /// </summary>
        i18n375,
        /// <summary>
        /// I18n394
        /// </summary>
        i18n394,
        /// <summary>
        /// I18n553
        /// </summary>
        i18n553,
        /// <summary>
        /// I18n557
        /// </summary>
        i18n557,
        /// <summary>
        /// I18n561
        /// </summary>
        i18n561,
        /// <summary>
        /// I18n563
        /// </summary>
        i18n563,
        /// <summary>
        /// IC Added TO RQ Manually
        /// </summary>
        IC_ADDED_TO_RQ_MANUALLY,
        /// <summary>
        /// II Added TO IC
        /// </summary>
        II_ADDED_TO_IC,
        /// <summary>
        /// In044 Plate created
        /// </summary>
        IN044_Plate_created,
        /// <summary>
        /// In045 Sampl assigned to plate
        /// </summary>
        IN045_Sampl_assigned_to_plate,
        /// <summary>
        /// In046 Plate updated
        /// </summary>
        IN046_Plate_updated,
        /// <summary>
        /// In051 Sampl removed from plate
        /// </summary>
        IN051_Sampl_removed_from_plate,
        /// <summary>
        /// In098 Request assign
        /// </summary>
        IN098_Request_assign,
        /// <summary>
        /// Incremental Version Create
        /// </summary>
        INCREMENTAL_VERSION_CREATE,
        /// <summary>
        /// Incremental Version Rupdate
        /// </summary>
        INCREMENTAL_VERSION_RUPDATE,
        /// <summary>
        /// Info Card
        /// </summary>
        InfoCard,
        /// <summary>
        /// Info Card Added
        /// </summary>
        InfoCardAdded,
        /// <summary>
        /// Info Card Attached
        /// </summary>
        InfoCardAttached,
        /// <summary>
        /// Info Card Created
        /// </summary>
        InfoCardCreated,
        /// <summary>
        /// Info Card Document Created
        /// </summary>
        InfoCardDocumentCreated,
        /// <summary>
        /// Info Card Updated
        /// </summary>
        InfoCardUpdated,
        /// <summary>
        /// Info Field
        /// </summary>
        InfoField,
        /// <summary>
        /// Info Field Created
        /// </summary>
        InfoFieldCreated,
        /// <summary>
        /// Info Field Dc Config
        /// </summary>
        InfoFieldDcConfig,
        /// <summary>
        /// Info Field Documents Config
        /// </summary>
        InfoFieldDocumentsConfig,
        /// <summary>
        /// Info Field Overruled By Info Card
        /// </summary>
        InfoFieldOverruledByInfoCard,
        /// <summary>
        /// Info Field Overruled By Troubleshooting
        /// </summary>
        InfoFieldOverruledByTroubleshooting,
        /// <summary>
        /// Infofieldparameterspecsetattribute Added
        /// </summary>
        INFOFIELDPARAMETERSPECSETATTRIBUTE_ADDED,
        /// <summary>
        /// Infofieldparameterspecsetattribute Deleted
        /// </summary>
        INFOFIELDPARAMETERSPECSETATTRIBUTE_DELETED,
        /// <summary>
        /// Infofieldparameterspecsetattribute Updated
        /// </summary>
        INFOFIELDPARAMETERSPECSETATTRIBUTE_UPDATED,
        /// <summary>
        /// Info Profile Ii Dc Config
        /// </summary>
        InfoProfileIiDcConfig,
        /// <summary>
        /// Ins
        /// </summary>
        Ins,
        /// <summary>
        /// Ins Del
        /// </summary>
        InsDel,
        /// <summary>
        /// Insert 000
        /// </summary>
        INSERT_000,
        /// <summary>
        /// Insert Eqdet
        /// </summary>
        INSERT_EQDET,
        /// <summary>
        /// Insert Request Template Request Template
        /// </summary>
        Insert_RequestTemplateRequestTemplate,
        /// <summary>
        /// Insert By Copy
        /// </summary>
        InsertByCopy,
        /// <summary>
        /// Insert Cy Au Attribute
        /// </summary>
        InsertCyAu_Attribute,
        /// <summary>
        /// Inserted TAC
        /// </summary>
        InsertedTAC,
        /// <summary>
        /// Insert Lo
        /// </summary>
        InsertLo,
        /// <summary>
        /// Insert New Object Version
        /// </summary>
        InsertNewObjectVersion,
        /// <summary>
        /// Insert Object
        /// </summary>
        InsertObject,
        /// <summary>
        /// Insert Record
        /// </summary>
        InsertRecord,
        /// <summary>
        /// Instance Created
        /// </summary>
        InstanceCreated,
        /// <summary>
        /// Instance Deleted
        /// </summary>
        InstanceDeleted,
        /// <summary>
        /// Instance Updated
        /// </summary>
        InstanceUpdated,
        /// <summary>
        /// Last Scheduled Updated
        /// </summary>
        LastScheduledUpdated,
        /// <summary>
        /// Le Modify
        /// </summary>
        leModify,
        /// <summary>
        /// Le Modify606
        /// </summary>
        leModify606,
        /// <summary>
        /// Le New
        /// </summary>
        leNew,
        /// <summary>
        /// Le Version601
        /// </summary>
        leVersion601,
        /// <summary>
        /// Libe Appreczone1
        /// </summary>
        LibeAppreczone1,
        /// <summary>
        /// Libei Lsp Study
        /// </summary>
        LibeiLspStudy,
        /// <summary>
        /// Link
        /// </summary>
        LINK,
        /// <summary>
        /// Lrtiip
        /// </summary>
        LRTIIP,
        /// <summary>
        /// Lrtirt
        /// </summary>
        LRTIRT,
        /// <summary>
        /// Lrtist
        /// </summary>
        LRTIST,
        /// <summary>
        /// Lscrap
        /// </summary>
        LSCRAP,
        /// <summary>
        /// Lscrdf
        /// </summary>
        LSCRDF,
        /// <summary>
        /// Lscrmt
        /// </summary>
        LSCRMT,
        /// <summary>
        /// Lstiip
        /// </summary>
        LSTIIP,
        /// <summary>
        /// Lstipp
        /// </summary>
        LSTIPP,
        /// <summary>
        /// Lstist
        /// </summary>
        LSTIST,
        /// <summary>
        /// LY Pref ADD
        /// </summary>
        LY_PREF_ADD,
        /// <summary>
        /// LY Pref Delete
        /// </summary>
        LY_PREF_DELETE,
        /// <summary>
        /// LY Pref UPD
        /// </summary>
        LY_PREF_UPD,
        /// <summary>
        /// ME Edit
        /// </summary>
        ME_EDIT,
        /// <summary>
        /// ME NEW
        /// </summary>
        ME_NEW,
        /// <summary>
        /// Method Cell List Filled
        /// </summary>
        METHOD_CELL_LIST_FILLED,
        /// <summary>
        /// Method Cel Added
        /// </summary>
        MethodCelAdded,
        /// <summary>
        /// Method Cell Deletion
        /// </summary>
        MethodCellDeletion,
        /// <summary>
        /// Method Cell Document
        /// </summary>
        MethodCellDocument,
        /// <summary>
        /// Method Cell Document File
        /// </summary>
        MethodCellDocumentFile,
        /// <summary>
        /// Method Cell Document Version
        /// </summary>
        MethodCellDocumentVersion,
        /// <summary>
        /// Method Cell Value List Value Deletion
        /// </summary>
        MethodCellValueListValueDeletion,
        /// <summary>
        /// Methoddefinition Edit
        /// </summary>
        METHODDEFINITION_EDIT,
        /// <summary>
        /// Methoddefinition NEW Version From
        /// </summary>
        METHODDEFINITION_NEW_VERSION_FROM,
        /// <summary>
        /// Method Definition Attribute Added
        /// </summary>
        MethodDefinitionAttributeAdded,
        /// <summary>
        /// Method Definition Attribute Deleted
        /// </summary>
        MethodDefinitionAttributeDeleted,
        /// <summary>
        /// Method Definition Attribute Updated
        /// </summary>
        MethodDefinitionAttributeUpdated,
        /// <summary>
        /// Modification
        /// </summary>
        MODIFICATION,
        /// <summary>
        /// Modified
        /// </summary>
        Modified,
        /// <summary>
        /// Modified749
        /// </summary>
        Modified749,
        /// <summary>
        /// Modify
        /// </summary>
        MODIFY,
        /// <summary>
        /// Modify Info Field Definition PBS
        /// </summary>
        ModifyInfoFieldDefinitionPBS,
        /// <summary>
        /// Modify Manual Info Card
        /// </summary>
        ModifyManualInfoCard,
        /// <summary>
        /// Modify Object
        /// </summary>
        ModifyObject,
        /// <summary>
        /// Modify Record
        /// </summary>
        ModifyRecord,
        /// <summary>
        /// Modify User Profile Overriden Functional Access Rights Entity
        /// </summary>
        ModifyUserProfileOverridenFunctionalAccessRightsEntity,
        /// <summary>
        /// Modify Wt Record
        /// </summary>
        ModifyWtRecord,
        /// <summary>
        /// New Lot Wft Edited
        /// </summary>
        NewLotWftEdited,
        /// <summary>
        /// New Lot Wft Inserted
        /// </summary>
        NewLotWftInserted,
        /// <summary>
        /// New Object
        /// </summary>
        NewObject,
        /// <summary>
        /// New Variant
        /// </summary>
        NewVariant,
        /// <summary>
        /// New Version
        /// </summary>
        NewVersion,
        /// <summary>
        /// New Version Own Task
        /// </summary>
        NewVersion_OwnTask,
        /// <summary>
        /// New Version Created
        /// </summary>
        NewVersionCreated,
        /// <summary>
        /// Object Assigned To Sample
        /// </summary>
        ObjectAssignedToSample,
        /// <summary>
        /// Object Copied
        /// </summary>
        ObjectCopied,
        /// <summary>
        /// Object Last Scheduled Updated
        /// </summary>
        ObjectLastScheduledUpdated,
        /// <summary>
        /// Object Modified
        /// </summary>
        ObjectModified,
        /// <summary>
        /// Object Updated
        /// </summary>
        ObjectUpdated,
        /// <summary>
        /// Object Version Created
        /// </summary>
        ObjectVersionCreated,
        /// <summary>
        /// Object Work Space Add
        /// </summary>
        ObjectWorkSpaceAdd,
        /// <summary>
        /// Object Work Space A Type
        /// </summary>
        ObjectWorkSpaceAType,
        /// <summary>
        /// Object Work Space Rem
        /// </summary>
        ObjectWorkSpaceRem,
        /// <summary>
        /// Object Work Space R Type
        /// </summary>
        ObjectWorkSpaceRType,
        /// <summary>
        /// Origin
        /// </summary>
        Origin,
        /// <summary>
        /// Parameter Definition ADD
        /// </summary>
        PARAMETER_DEFINITION_ADD,
        /// <summary>
        /// Parameter Definition Change
        /// </summary>
        PARAMETER_DEFINITION_CHANGE,
        /// <summary>
        /// Parameter Definition Delete
        /// </summary>
        PARAMETER_DEFINITION_DELETE,
        /// <summary>
        /// Parameter Definition Attribute Change Ex18
        /// </summary>
        ParameterDefinitionAttributeChangeEx18,
        /// <summary>
        /// Parameter Definition Attribute Change Ex19
        /// </summary>
        ParameterDefinitionAttributeChangeEx19,
        /// <summary>
        /// Parameter Definition Attribute Change Ex20
        /// </summary>
        ParameterDefinitionAttributeChangeEx20,
        /// <summary>
        /// Parameter Group Attached
        /// </summary>
        ParameterGroupAttached,
        /// <summary>
        /// Parameter Group Copied
        /// </summary>
        ParameterGroupCopied,
        /// <summary>
        /// Parameter Method
        /// </summary>
        ParameterMethod,
        /// <summary>
        /// Parameter Profile Context Inserted
        /// </summary>
        ParameterProfileContextInserted,
        /// <summary>
        /// Parameter Profile Context Removed
        /// </summary>
        ParameterProfileContextRemoved,
        /// <summary>
        /// Parameter Profile Context Seq Changed
        /// </summary>
        ParameterProfileContextSeqChanged,
        /// <summary>
        /// Parameter Profile Inserted
        /// </summary>
        ParameterProfileInserted,
        /// <summary>
        /// Parameter Profile Parameter
        /// </summary>
        ParameterProfileParameter,
        /// <summary>
        /// Parameter Profile Removed
        /// </summary>
        ParameterProfileRemoved,
        /// <summary>
        /// Parameter Profile Seq Changed
        /// </summary>
        ParameterProfileSeqChanged,
        /// <summary>
        /// Pharma Document Download
        /// </summary>
        PharmaDocumentDownload,
        /// <summary>
        /// Pharma Document Download From Info Profile
        /// </summary>
        PharmaDocumentDownloadFromInfoProfile,
        /// <summary>
        /// Plate Type Using Attribute
        /// </summary>
        PlateTypeUsingAttribute,
        /// <summary>
        /// Plau Assigned
        /// </summary>
        PLAU_Assigned,
        /// <summary>
        /// Plau Changed
        /// </summary>
        PLAU_Changed,
        /// <summary>
        /// Plau Released
        /// </summary>
        PLAU_Released,
        /// <summary>
        /// Record Created
        /// </summary>
        RecordCreated,
        /// <summary>
        /// Record Deleted
        /// </summary>
        RecordDeleted,
        /// <summary>
        /// Record Inserted
        /// </summary>
        RecordInserted,
        /// <summary>
        /// Record Updated
        /// </summary>
        RecordUpdated,
        /// <summary>
        /// Remove
        /// </summary>
        Remove,
        /// <summary>
        /// Remove Assigned Specification
        /// </summary>
        RemoveAssignedSpecification,
        /// <summary>
        /// Removed744
        /// </summary>
        Removed744,
        /// <summary>
        /// Removed745
        /// </summary>
        Removed745,
        /// <summary>
        /// Remove Equip From Equip
        /// </summary>
        RemoveEquipFromEquip,
        /// <summary>
        /// Remove From Collection
        /// </summary>
        RemoveFromCollection,
        /// <summary>
        /// Remove User Profile Overriden Functional Access Rights Entity
        /// </summary>
        RemoveUserProfileOverridenFunctionalAccessRightsEntity,
        /// <summary>
        /// Request
        /// </summary>
        Request,
        /// <summary>
        /// Request Class Description Modified
        /// </summary>
        RequestClassDescriptionModified,
        /// <summary>
        /// Request Location Created
        /// </summary>
        RequestLocationCreated,
        /// <summary>
        /// Rich Text Info Field Updated
        /// </summary>
        RICH_TEXT_INFO_FIELD_UPDATED,
        /// <summary>
        /// Rndv Au Attr Val Created
        /// </summary>
        RndvAuAttrValCreated,
        /// <summary>
        /// Rndv Au Attr Val Updated
        /// </summary>
        RndvAuAttrValUpdated,
        /// <summary>
        /// Rndv Plt Ip CR
        /// </summary>
        RndvPltIp_CR,
        /// <summary>
        /// Rndv Plt Ip DE
        /// </summary>
        RndvPltIp_DE,
        /// <summary>
        /// Rndv Plt Ip UPD
        /// </summary>
        RndvPltIp_UPD,
        /// <summary>
        /// Rndv Rt Ip Au Added
        /// </summary>
        RndvRtIpAuAdded,
        /// <summary>
        /// Rndv Rt Ip Au Deleted
        /// </summary>
        RndvRtIpAuDeleted,
        /// <summary>
        /// Rndv Rt Ip Au Updated
        /// </summary>
        RndvRtIpAuUpdated,
        /// <summary>
        /// Rndvwftpip Deleted
        /// </summary>
        RNDVWFTPIP_DELETED,
        /// <summary>
        /// Rndvwftpip Inserted
        /// </summary>
        RNDVWFTPIP_INSERTED,
        /// <summary>
        /// Rndvwftpip Updated
        /// </summary>
        RNDVWFTPIP_UPDATED,
        /// <summary>
        /// Rpma DEL
        /// </summary>
        RPMA_DEL,
        /// <summary>
        /// Rpma INS
        /// </summary>
        RPMA_INS,
        /// <summary>
        /// Rpma UPD
        /// </summary>
        RPMA_UPD,
        /// <summary>
        /// Rq Obj Removed
        /// </summary>
        RqObjRemoved,
        /// <summary>
        /// Rq Rq Created
        /// </summary>
        RqRqCreated,
        /// <summary>
        /// Rq Samp Assigned
        /// </summary>
        RqSampAssigned,
        /// <summary>
        /// Rq Spec Assigned
        /// </summary>
        RqSpec_Assigned,
        /// <summary>
        /// Sample
        /// </summary>
        Sample,
        /// <summary>
        /// Sample Created In Sample Plan
        /// </summary>
        SampleCreatedInSamplePlan,
        /// <summary>
        /// Sample Dynamic Info Field Updated
        /// </summary>
        SampleDynamicInfoFieldUpdated,
        /// <summary>
        /// Sample Header Updated
        /// </summary>
        SampleHeaderUpdated,
        /// <summary>
        /// Sample Info Card Attribute
        /// </summary>
        SampleInfoCardAttribute,
        /// <summary>
        /// Sample Info Card Document Created
        /// </summary>
        SampleInfoCardDocumentCreated,
        /// <summary>
        /// Sample Info Card Document Deleted
        /// </summary>
        SampleInfoCardDocumentDeleted,
        /// <summary>
        /// Sample Info Card Document Updated
        /// </summary>
        SampleInfoCardDocumentUpdated,
        /// <summary>
        /// Sample Info Field
        /// </summary>
        SampleInfoField,
        /// <summary>
        /// Sample Info Profile Assignment
        /// </summary>
        SampleInfoProfileAssignment,
        /// <summary>
        /// Sample Location Created
        /// </summary>
        SampleLocationCreated,
        /// <summary>
        /// Sample Parameter Attribute Added
        /// </summary>
        SampleParameterAttributeAdded,
        /// <summary>
        /// Sample Parameter Attribute Removed
        /// </summary>
        SampleParameterAttributeRemoved,
        /// <summary>
        /// Sample Parameter Attribute Updated
        /// </summary>
        SampleParameterAttributeUpdated,
        /// <summary>
        /// Sample Set
        /// </summary>
        SampleSet,
        /// <summary>
        /// Sampling
        /// </summary>
        Sampling,
        /// <summary>
        /// Save Info Profile
        /// </summary>
        SaveInfoProfile,
        /// <summary>
        /// Scheduled Intervention Time Based Modified
        /// </summary>
        ScheduledInterventionTimeBasedModified,
        /// <summary>
        /// Scheduler Event Info Card Section Updated
        /// </summary>
        SchedulerEventInfoCardSectionUpdated,
        /// <summary>
        /// Scpa Dc
        /// </summary>
        ScpaDc,
        /// <summary>
        /// Scpa Dc Removed
        /// </summary>
        ScpaDcRemoved,
        /// <summary>
        /// SDL Deleted
        /// </summary>
        SDL_DELETED,
        /// <summary>
        /// SDL Updated
        /// </summary>
        SDL_UPDATED,
        /// <summary>
        /// Set Sample Parameter Group Attribute
        /// </summary>
        SetSampleParameterGroupAttribute,
        /// <summary>
        /// Specific Context Delete
        /// </summary>
        SPECIFIC_CONTEXT_DELETE,
        /// <summary>
        /// Specific Definition Delete
        /// </summary>
        SPECIFIC_DEFINITION_DELETE,
        /// <summary>
        /// Specific Parameter Profile Delete
        /// </summary>
        SPECIFIC_PARAMETER_PROFILE_DELETE,
        /// <summary>
        /// Specification In Complex Specification Set Initialized
        /// </summary>
        SpecificationInComplexSpecificationSetInitialized,
        /// <summary>
        /// Specification Set Initialized
        /// </summary>
        SpecificationSetInitialized,
        /// <summary>
        /// Stability Study Substance Document
        /// </summary>
        StabilityStudySubstanceDocument,
        /// <summary>
        /// Standalone Insert
        /// </summary>
        StandaloneInsert,
        /// <summary>
        /// Status Change Not Allowed
        /// </summary>
        StatusChangeNotAllowed,
        /// <summary>
        /// ST Deletion
        /// </summary>
        STDeletion,
        /// <summary>
        /// ST Insertion
        /// </summary>
        STInsertion,
        /// <summary>
        /// ST Update
        /// </summary>
        STUpdate,
        /// <summary>
        /// Transisted to status Reanalyzed
        /// </summary>
        Transisted_to_status_REANALYZED,
        /// <summary>
        /// Transition Added
        /// </summary>
        TransitionAdded,
        /// <summary>
        /// Transition Became Automatic
        /// </summary>
        TransitionBecameAutomatic,
        /// <summary>
        /// Transition Condition Added
        /// </summary>
        TransitionConditionAdded,
        /// <summary>
        /// Transition Condition Changed
        /// </summary>
        TransitionConditionChanged,
        /// <summary>
        /// Transition Updated
        /// </summary>
        TransitionUpdated,
        /// <summary>
        /// U
        /// </summary>
        U,
        /// <summary>
        /// Unassign Sample Attribute
        /// </summary>
        UnassignSampleAttribute,
        /// <summary>
        /// UPD
        /// </summary>
        UPD,
        /// <summary>
        /// Update
        /// </summary>
        Update,
        /// <summary>
        /// Update 002
        /// </summary>
        UPDATE_002,
        /// <summary>
        /// Update Eqdet
        /// </summary>
        UPDATE_EQDET,
        /// <summary>
        /// Update Request Template Request Template
        /// </summary>
        Update_RequestTemplateRequestTemplate,
        /// <summary>
        /// Update By Classification System Change
        /// </summary>
        UpdateByClassificationSystemChange,
        /// <summary>
        /// Update By Menu Item
        /// </summary>
        UpdateByMenuItem,
        /// <summary>
        /// Update By Translation
        /// </summary>
        UpdateByTranslation,
        /// <summary>
        /// Update Cy Au Attribute
        /// </summary>
        UpdateCyAu_Attribute,
        /// <summary>
        /// Updated custom attribute At26
        /// </summary>
        updated_custom_attribute_AT26,
        /// <summary>
        /// Update From Cassandra Save
        /// </summary>
        UpdateFromCassandraSave,
        /// <summary>
        /// Updateitem
        /// </summary>
        UPDATEITEM,
        /// <summary>
        /// Updatelink
        /// </summary>
        UPDATELINK,
        /// <summary>
        /// Update Lo
        /// </summary>
        UpdateLo,
        /// <summary>
        /// Update Lo Commit
        /// </summary>
        UpdateLoCommit,
        /// <summary>
        /// Update Pp Au
        /// </summary>
        UpdatePpAu,
        /// <summary>
        /// Update Properties
        /// </summary>
        UpdateProperties,
        /// <summary>
        /// Update Record
        /// </summary>
        UpdateRecord,
        /// <summary>
        /// Update Relation
        /// </summary>
        UpdateRelation,
        /// <summary>
        /// Update R Tto ST Attribute
        /// </summary>
        UpdateRTtoSTAttribute,
        /// <summary>
        /// Update Sample Parameter Group Attribute
        /// </summary>
        UpdateSampleParameterGroupAttribute,
        /// <summary>
        /// Update Sample Template Parameter
        /// </summary>
        UpdateSampleTemplateParameter,
        /// <summary>
        /// Updates In Preferences
        /// </summary>
        UpdatesInPreferences,
        /// <summary>
        /// Update Wt Record
        /// </summary>
        UpdateWtRecord,
        /// <summary>
        /// Upd Inf Fld Def
        /// </summary>
        UpdInfFldDef,
        /// <summary>
        /// User Assigned To Authorization
        /// </summary>
        UserAssignedToAuthorization,
        /// <summary>
        /// User Assignment Added
        /// </summary>
        UserAssignmentAdded,
        /// <summary>
        /// User Assignment Changed
        /// </summary>
        UserAssignmentChanged,
        /// <summary>
        /// User Assignment Removed
        /// </summary>
        UserAssignmentRemoved,
        /// <summary>
        /// Usercomp Deleted
        /// </summary>
        USERCOMP_DELETED,
        /// <summary>
        /// Usercomp Inserted
        /// </summary>
        USERCOMP_INSERTED,
        /// <summary>
        /// Usercomp Update
        /// </summary>
        USERCOMP_UPDATE,
        /// <summary>
        /// User Has Been Added
        /// </summary>
        UserHasBeenAdded,
        /// <summary>
        /// User Has Been Deleted
        /// </summary>
        UserHasBeenDeleted,
        /// <summary>
        /// User Has Been Updated
        /// </summary>
        UserHasBeenUpdated,
        /// <summary>
        /// User Profile Added
        /// </summary>
        UserProfileAdded,
        /// <summary>
        /// User Profile Assignment Added
        /// </summary>
        UserProfileAssignmentAdded,
        /// <summary>
        /// User Profile Assignment Changed
        /// </summary>
        UserProfileAssignmentChanged,
        /// <summary>
        /// User Profile Assignment Removed
        /// </summary>
        UserProfileAssignmentRemoved,
        /// <summary>
        /// User Profile Un Assigned
        /// </summary>
        UserProfileUnAssigned,
        /// <summary>
        /// User Revoked From Authorization
        /// </summary>
        UserRevokedFromAuthorization,
        /// <summary>
        /// Value List Insert
        /// </summary>
        ValueListInsert,
        /// <summary>
        /// Value List Update
        /// </summary>
        ValueListUpdate,
        /// <summary>
        /// W IP Attribute Added
        /// </summary>
        W_IP_ATTRIBUTE_ADDED,
        /// <summary>
        /// W IP Attribute Deleted
        /// </summary>
        W_IP_ATTRIBUTE_DELETED,
        /// <summary>
        /// W IP Attribute Updated
        /// </summary>
        W_IP_ATTRIBUTE_UPDATED,
        /// <summary>
        /// Wft Edited
        /// </summary>
        WftEdited,
        /// <summary>
        /// Wft Version Changed
        /// </summary>
        WftVersionChanged,
        /// <summary>
        /// What Sample Method Attribute Added
        /// </summary>
        WHAT_SAMPLE_METHOD_ATTRIBUTE_ADDED,
        /// <summary>
        /// Worksheet Infocard Attribute
        /// </summary>
        WorksheetInfocardAttribute,
        /// <summary>
        /// Worksheet Infocard Attribute Deleted
        /// </summary>
        WorksheetInfocardAttributeDeleted,
        /// <summary>
        /// Worksheet Infocard Attribute Value Changed
        /// </summary>
        WorksheetInfocardAttributeValueChanged,
        /// <summary>
        /// Worksheet Type Attribute Master Data Added
        /// </summary>
        WorksheetTypeAttributeMasterDataAdded,
        /// <summary>
        /// Worksheet Type Attribute Master Data Deleted
        /// </summary>
        WorksheetTypeAttributeMasterDataDeleted,
        /// <summary>
        /// Worksheet Type Attribute Master Data Updated
        /// </summary>
        WorksheetTypeAttributeMasterDataUpdated,
        /// <summary>
        /// Wp Attribute Added
        /// </summary>
        WpAttribute_Added,
        /// <summary>
        /// Wp Attribute Removed
        /// </summary>
        WpAttribute_Removed,
        /// <summary>
        /// Wp Attribute Updated
        /// </summary>
        WpAttribute_Updated,
        /// <summary>
        /// Wrksh Attch UPD
        /// </summary>
        WRKSH_ATTCH_UPD,
        /// <summary>
        /// Wrksh INF
        /// </summary>
        WRKSH_INF,
        /// <summary>
        /// Wrksh INF Translation
        /// </summary>
        WRKSH_INF_TRANSLATION,
        /// <summary>
        /// Wrksh INF UPD
        /// </summary>
        WRKSH_INF_UPD,
        /// <summary>
        /// Wrksh REP
        /// </summary>
        WRKSH_REP,
        /// <summary>
        /// Wrksh REP UPD
        /// </summary>
        WRKSH_REP_UPD,
        /// <summary>
        /// Wrksh WL UPD
        /// </summary>
        WRKSH_WL_UPD,
        /// <summary>
        /// WS Info Card
        /// </summary>
        WSInfoCard,
        /// <summary>
        /// WS Info Card Update
        /// </summary>
        WSInfoCardUpdate,

        /// <summary>
        /// Add Pp Pr Au
        /// </summary>
        AddPpPrAu,
        /// <summary>
        /// Delete Pp Pr Au
        /// </summary>
        DeletePpPrAu,
        /// <summary>
        /// Specific Context ADD
        /// </summary>
        SPECIFIC_CONTEXT_ADD,
        /// <summary>
        /// Specific Context Change
        /// </summary>
        SPECIFIC_CONTEXT_CHANGE,
        /// <summary>
        /// Specific Definition ADD
        /// </summary>
        SPECIFIC_DEFINITION_ADD,
        /// <summary>
        /// Specific Definition Change
        /// </summary>
        SPECIFIC_DEFINITION_CHANGE,
        /// <summary>
        /// Specific Parameter Profile ADD
        /// </summary>
        SPECIFIC_PARAMETER_PROFILE_ADD,
        /// <summary>
        /// Specific Parameter Profile Change
        /// </summary>
        SPECIFIC_PARAMETER_PROFILE_CHANGE,
        /// <summary>
        /// Update Pp Pr Au
        /// </summary>
        UpdatePpPrAu,

        /// <summary>
        /// Add Infofield Referenced Object
        /// </summary>
        AddInfofieldReferencedObject,
        /// <summary>
        /// Add Infofield Sql
        /// </summary>
        AddInfofieldSql,
        /// <summary>
        /// Modify Infofield
        /// </summary>
        ModifyInfofield,
        /// <summary>
        /// Modify Infofield Referenced Object
        /// </summary>
        ModifyInfofieldReferencedObject,
        // codes that the specification, formulation and enquiry parts (020, 009, 004) write
        ADD_ADDITIONAL_ALLERGEN,
        ADD_BOM_ITEM,
        ADD_MATERIAL_LO,
        AddBomAttribute,
        AddedFormulationLayoutDetail,
        AddedFormulationLayoutDetailAttr,
        AddedFormulationLayoutDetailCalParam,
        AddedFormulationLayoutDetailParam,
        AddedFormulationLayoutDetailPrice,
        AllAllSSChanged,
        ApplyAttribute,
        ApprovalConfigurationChanged,
        ApprovalProfileAddedToSpecification,
        ApprovalProfileConfigurationChanged,
        ApprovalRemovedFromSpecification,
        AssignSpecification,
        BomItemMerge,
        BomMerge,
        BomMoveItem,
        COMP_AU,
        COMP_AU_ADD,
        COMP_AU_DEL,
        CONFIG_FR_IP_ATTRIBUTE_ADDED,
        CONFIG_FR_IP_ATTRIBUTE_MODIFIED,
        CONFIG_FR_IP_ATTRIBUTE_REMOVED,
        ChangeHistory,
        CompAdded,
        CompDeleted,
        CompUpdated,
        ComponentAllergenAdded,
        ComponentAllergenDeleted,
        ComponentChanged,
        ComponentCreated,
        ComponentCreatedVersionCopied,
        ComponentSynonymAdded,
        ComponentSynonymDeleted,
        ComponentUpdated,
        CopiedFormulationLayoutDetail,
        DELETE_ADDITIONAL_ALLERGEN,
        DataNotSaved,
        DeleteBomAttribute,
        DeletedFormulationLayoutDetail,
        DeletedFormulationLayoutDetailAttr,
        DeletedFormulationLayoutDetailCalParam,
        DeletedFormulationLayoutDetailParam,
        DeletedFormulationLayoutDetailPrice,
        Document_BomDocument,
        Document_ComponentListDocument,
        Document_SpreadSheetDocument,
        DuplicateRecord,
        EditedSProperty,
        Enquiry,
        EsnMergedDocument,
        FMT_LAYOUT_ADDED,
        FMT_LAYOUT_REMOVED,
        FUNCTION_C,
        FUNCTION_I,
        FUNCTION_U,
        FormulationVersionWantToBeChanged,
        GotUpdatedFromMaterials,
        HistoryDown,
        Imported,
        InfoCardIpManuallyAdded,
        InfoFieldAdded,
        InfoFieldAttachedDocument,
        InfoFieldSimpleDocument,
        InheritanceAddAttribute,
        InheritanceChangeAttribute,
        InheritanceDeleteAttribute,
        InsertLocation,
        InsertMaterial,
        InsertUnverified,
        Inserted,
        Insertion,
        MatAttAdd,
        MatAttDel,
        MatAttUpd,
        MaterialAddedWithBomImport,
        MaterialPlantRemoved,
        ModifiedFormulationLayoutDetailParamSequence,
        ModifyWorkableLinkResults,
        ModifyWorkableResults,
        MovedFormulationLayoutDetail,
        NewMaterialHasBeenAdded,
        NewRecord,
        ObjectCoordinatorLink,
        SF_02_SpecType_Added,
        SF_03_SpecType_Modified,
        SF_04_APPR_AddedUS,
        SF_05_APPR_AddedUP,
        SF_06_APPR_RemovedUS,
        SF_07_APPR_RemovedUP,
        SSAdded,
        SYNONYM_REGULATION_ADDED,
        SYNONYM_REGULATION_REMOVED,
        Spec,
        SpecExtendFromDate,
        Specification,
        SpecificationInfoField,
        SpecificationPropertyAdded,
        SpecificationPropertyChanged,
        SpecificationPropertyRemoved,
        UPDATE_BOM_ITEM,
        UpdateBomAttribute,
        UpdateMaterial,
        UpdateUnverified,
        UpdatedFormulationLayoutDetail,
        UpdatedFormulationLayoutDetailAttr,
        UpdatedFormulationLayoutDetailCalParam,
        UpdatedFormulationLayoutDetailParam,
        UpdatedFormulationLayoutDetailPrice,
        Verified,
        bomHasBeenDeleted,
        bomItemHasBeenDeleted,
        catSpecificationSpecificationAssigned,
        frmh,
        hdup,
        nwfr,
        nwvr,
        verf
    }
}
