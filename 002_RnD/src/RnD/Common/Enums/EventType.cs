/*
 * Numbers each kind of event this enum lists and pairs each number with a text code held in a
 * System.ComponentModel Description attribute. The integer and the code are written separately,
 * and the code often differs from the member name: it may shorten a word (RqInfoCardUpdated for
 * RequestInfoCardUpdated), use other wording, or keep capitals and underscores. Every value is
 * stated explicitly, and they run upward from 0 to 338 in rough blocks by object kind, so moving a
 * line never renumbers a member.
 */
using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines the type of event that has occured in the system.
    /// </summary>
    public enum EventType
    {
        /// <summary>
        /// Undefined is 0, which is also the value any EventType field holds before it is assigned,
        /// so an unset event reads as Undefined; its code is the empty string rather than a name.
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// For the workflow events, values 1 to 14, each code is the member name spelled exactly,
        /// so here the name and the code can be read interchangeably; that stops holding at value
        /// 15, where codes begin to abbreviate.
        /// </summary>
        [Description("WorkflowCreated")]
        WorkflowCreated = 1,
        [Description("WorkflowUpdated")]
        WorkflowUpdated = 2,
        [Description("WorkflowStepCreated")]
        WorkflowStepCreated = 3,
        [Description("WorkflowInfoFieldUpdated")]
        WorkflowInfoFieldUpdated = 4,
        [Description("WorkflowStatusChanged")]
        WorkflowStatusChanged = 5,
        [Description("WorkflowValidateStepCompleted")]
        WorkflowValidateStepCompleted = 6,
        [Description("WorkflowStepStatusChanged")]
        WorkflowStepStatusChanged = 7,
        [Description("WorkflowStepUpdated")]
        WorkflowStepUpdated = 8,
        [Description("WorkflowInfoCardCreated")]
        WorkflowInfoCardCreated = 9,
        [Description("WorkflowAttributeAdded")]
        WorkflowAttributeAdded = 10,
        [Description("WorkflowAttributeUpdated")]
        WorkflowAttributeUpdated = 11,
        [Description("WorkflowAttributeDeleted")]
        WorkflowAttributeDeleted = 12,
        [Description("WorkflowInfoFieldCreated")]
        WorkflowInfoFieldCreated = 13,
        [Description("WorkflowSampleAssigned")]
        WorkflowSampleAssigned = 14,
        /// <summary>
        /// From here, request and sample info-card codes write Rq where the name has Request and Sc
        /// where it has Sample, so parsing such a code against the enum's own member names finds no
        /// match; the pairing lives only in these attributes.
        /// </summary>
        [Description("RqInfoCardUpdated")]
        RequestInfoCardUpdated = 15,
        [Description("RqInfoCardCreated")]
        RequestInfoCardCreated = 16,
        /// <summary>
        /// SampleInfoCardCreated and SampleInfoCardUpdated share the Sc prefix with
        /// SampleInfoFieldCreated (19), while the workflow info-field events above keep the full
        /// word, so the abbreviation depends on the member, not on a rule.
        /// </summary>
        [Description("ScInfoCardCreated")]
        SampleInfoCardCreated = 17,
        [Description("ScInfoCardUpdated")]
        SampleInfoCardUpdated = 18,
        [Description("ScInfoFieldCreated")]
        SampleInfoFieldCreated = 19,
        [Description("ObjectCreated")]
        ObjectCreated = 20,
        [Description("ObjectDeleted")]
        ObjectDeleted = 21,
        /// <summary>
        /// RequestCreated and RequestPlanned keep the full word Request in their codes even though
        /// the neighbouring info-card codes shorten it to Rq; the next two, values 24 and 25, go
        /// back to Rq.
        /// </summary>
        [Description("RequestCreated")]
        RequestCreated = 22,
        [Description("RequestPlanned")]
        RequestPlanned = 23,
        [Description("RqInfoCreated")]
        RequestInfoCreated = 24,
        [Description("RqInfoFieldCreated")]
        RequestInfoFieldCreated = 25,
        [Description("EnquiryInfoCardCreated")]
        EnquiryInfoCardCreated = 26,
        [Description("SpecificationInfoCardCreated")]
        SpecificationInfoCardCreated = 27,
        [Description("SpecificationInfoCardCopied")]
        SpecificationInfoCardCopied = 28,
        [Description("SpecificationPEDUpdated")]
        SpecificationPEDUpdated = 29,
        /// <summary>
        /// Values 30 to 34 are info-field and info-card events with no object prefix in name or
        /// code; they are separate values from the prefixed workflow, sample and request info-field
        /// events, so handling one does not cover the others.
        /// </summary>
        [Description("InfoFieldCreated")]
        InfoFieldCreated = 30,
        [Description("InfoCardUpdated")]
        InfoCardUpdated = 31,
        [Description("InfoFieldUpdated")]
        InfoFieldUpdated = 32,
        [Description("InfoFieldModified")]
        InfoFieldModified = 33,
        /// <summary>
        /// InfoFieldDelete (34) and DeleteInfoField (246) are two separate members with their own
        /// values and codes; code text that differs only in word order names a different event.
        /// </summary>
        [Description("InfoFieldDelete")]
        InfoFieldDelete = 34,
        [Description("ParameterGroupUpdated")]
        ParameterGroupUpdated = 35,
        [Description("ParameterGroupCreated")]
        ParameterGroupCreated = 36,
        [Description("ParameterGroupAttributeCreated")]
        ParameterGroupAttributeCreated = 37,
        [Description("ParameterUpdated")]
        ParameterUpdated = 38,
        [Description("ParameterCreated")]
        ParameterCreated = 39,
        [Description("ParameterAttributeCreated")]
        ParameterAttributeCreated = 40,
        /// <summary>
        /// The member is EvaluateMethodDetails but its code is EvaluateMeDetails: Me stands where
        /// the name has Method, as it does in MeReanalysisFromDetails (47), MeStatusChanged (112)
        /// and MeCancelled (138).
        /// </summary>
        [Description("EvaluateMeDetails")]
        EvaluateMethodDetails = 41,
        [Description("MethodCreated")]
        MethodCreated = 42,
        [Description("MethodUpdated")]
        MethodUpdated = 43,
        [Description("MethodResultUpdated")]
        MethodResultUpdated = 44,
        /// <summary>
        /// The reanalysis events at values 45 to 49 mix spellings: MethodReanalysis,
        /// MethodCellReanalysis and ParameterReanalysis keep full words, while the two FromDetails
        /// codes shorten to Me and Pa, so each code has to be taken from its own attribute.
        /// </summary>
        [Description("MethodReanalysis")]
        MethodReanalysis = 45,
        [Description("MethodCellReanalysis")]
        MethodCellReanalysis = 46,
        [Description("MeReanalysisFromDetails")]
        MethodReanalysisFromDetails = 47,
        [Description("ParameterReanalysis")]
        ParameterReanalysis = 48,
        [Description("PaReanalysisFromDetails")]
        ParameterReanalysisFromDetails = 49,
        [Description("SampleCreated")]
        SampleCreated = 50,
        [Description("SampleCopied")]
        SampleCopied = 51,
        [Description("MethodAttributeCreated")]
        MethodAttributeCreated = 52,
        [Description("MethodGroupKeyCreated")]
        MethodGroupKeyCreated = 53,
        /// <summary>
        /// ParameterProfileForRequestCreated and the request group-key and attribute events up to
        /// value 65 spell Request in full in their codes, unlike the Rq codes of the request
        /// info-card events.
        /// </summary>
        [Description("ParameterProfileForRequestCreated")]
        ParameterProfileForRequestCreated = 54,
        [Description("RequestGroupKeyCreated")]
        RequestGroupKeyCreated = 55,
        [Description("RequestUpdated")]
        RequestUpdated = 56,
        /// <summary>
        /// RequestInfoFieldCreated (25) is coded RqInfoFieldCreated while RequestInfoFieldUpdated
        /// spells Request in full, so the created and updated codes of the same object use
        /// different prefixes.
        /// </summary>
        [Description("RequestInfoFieldUpdated")]
        RequestInfoFieldUpdated = 57,
        [Description("SampleGroupKeyUpdated")]
        SampleGroupKeyUpdated = 58,
        [Description("SampleGroupKeyCreated")]
        SampleGroupKeyCreated = 59,
        [Description("SampleGroupKeyDeleted")]
        SampleGroupKeyDeleted = 60,
        [Description("RequestGroupKeyDeleted")]
        RequestGroupKeyDeleted = 61,
        [Description("RequestGroupKeyUpdated")]
        RequestGroupKeyUpdated = 62,
        [Description("RequestAttributeDeleted")]
        RequestAttributeDeleted = 63,
        [Description("RequestAttributeUpdated")]
        RequestAttributeUpdated = 64,
        [Description("RequestAttributeCreated")]
        RequestAttributeCreated = 65,
        /// <summary>
        /// Values 66 to 75 form three parallel sets for spec letters A, B and C, each with Added,
        /// Updated and Remove, with ParameterProfileUpdated (69) between the Added and Updated
        /// groups; a handler that covers one letter must list the other two separately, since each
        /// combination is its own value and code.
        /// </summary>
        [Description("ParameterProfileSpecAAdded")]
        ParameterProfileSpecAAdded = 66,
        [Description("ParameterProfileSpecBAdded")]
        ParameterProfileSpecBAdded = 67,
        [Description("ParameterProfileSpecCAdded")]
        ParameterProfileSpecCAdded = 68,
        [Description("ParameterProfileUpdated")]
        ParameterProfileUpdated = 69,
        [Description("ParameterProfileSpecAUpdated")]
        ParameterProfileSpecAUpdated = 70,
        [Description("ParameterProfileSpecBUpdated")]
        ParameterProfileSpecBUpdated = 71,
        [Description("ParameterProfileSpecCUpdated")]
        ParameterProfileSpecCUpdated = 72,
        /// <summary>
        /// The removal codes end in Remove, not Removed, matching the member names exactly.
        /// </summary>
        [Description("ParameterProfileSpecARemove")]
        ParameterProfileSpecARemove = 73,
        [Description("ParameterProfileSpecBRemove")]
        ParameterProfileSpecBRemove = 74,
        [Description("ParameterProfileSpecCRemove")]
        ParameterProfileSpecCRemove = 75,
        /// <summary>
        /// SampleAttributeCreated uses the code ScAttributeCreated, while SampleAttributeDeleted
        /// (86) and SampleAttributeUpdated (87) spell Sample in full, so even one object's
        /// attribute events do not share a prefix.
        /// </summary>
        [Description("ScAttributeCreated")]
        SampleAttributeCreated = 76,
        /// <summary>
        /// ParameterSpecCreated has no letter, while values 78 to 83 repeat the A, B, C pattern for
        /// copied and created spec sets; all seven are distinct values with distinct codes.
        /// </summary>
        [Description("ParameterSpecCreated")]
        ParameterSpecCreated = 77,
        [Description("ParameterSpecACopied")]
        ParameterSpecACopied = 78,
        [Description("ParameterSpecBCopied")]
        ParameterSpecBCopied = 79,
        [Description("ParameterSpecCCopied")]
        ParameterSpecCCopied = 80,
        [Description("ParameterSpecACreated")]
        ParameterSpecACreated = 81,
        [Description("ParameterSpecBCreated")]
        ParameterSpecBCreated = 82,
        [Description("ParameterSpecCCreated")]
        ParameterSpecCCreated = 83,
        [Description("SamplePlanned")]
        SamplePlanned = 84,
        [Description("SampleUpdated")]
        SampleUpdated = 85,
        [Description("SampleAttributeDeleted")]
        SampleAttributeDeleted = 86,
        [Description("SampleAttributeUpdated")]
        SampleAttributeUpdated = 87,
        [Description("SampleInfoFieldUpdated")]
        SampleInfoFieldUpdated = 88,
        /// <summary>
        /// SchedulerUpdated and SchedulerCreated spell the name in full; the scheduler status codes
        /// further down shorten it to Sch and Scht.
        /// </summary>
        [Description("SchedulerUpdated")]
        SchedulerUpdated = 89,
        [Description("SchedulerCreated")]
        SchedulerCreated = 90,
        /// <summary>
        /// RequestSampleCreated is coded RqScCreated, combining the Rq and Sc prefixes in the same
        /// order as the words of its name.
        /// </summary>
        [Description("RqScCreated")]
        RequestSampleCreated = 91,
        [Description("ParameterDefinitionUpdated")]
        ParameterDefinitionUpdated = 92,
        /// <summary>
        /// ParameterGroupReanalysed keeps the full name while ParameterGroupDetailsReanalysis (94)
        /// is coded PgDetailsReanalysis, using the Pg prefix that ParameterGroupStatusChanged (114)
        /// and ParameterGroupCancelled (136) also use.
        /// </summary>
        [Description("ParameterGroupReanalysed")]
        ParameterGroupReanalysed = 93,
        [Description("PgDetailsReanalysis")]
        ParameterGroupDetailsReanalysis = 94,
        /// <summary>
        /// Values 95 to 105 cover documents, and each code here matches its member name, so this
        /// block needs no prefix translation.
        /// </summary>
        [Description("DocumentAdded")]
        DocumentAdded = 95,
        [Description("DocumentCreated")]
        DocumentCreated = 96,
        [Description("DocumentUpdated")]
        DocumentUpdated = 97,
        [Description("DocumentUploaded")]
        DocumentUploaded = 98,
        [Description("DocumentVersionCreated")]
        DocumentVersionCreated = 99,
        [Description("DocumentGroupKeyCreated")]
        DocumentGroupKeyCreated = 100,
        [Description("DocumentGroupKeyUpdated")]
        DocumentGroupKeyUpdated = 101,
        [Description("DocumentGroupKeyDeleted")]
        DocumentGroupKeyDeleted = 102,
        [Description("DocumentAttributeCreated")]
        DocumentAttributeCreated = 103,
        [Description("DocumentAttributeUpdated")]
        DocumentAttributeUpdated = 104,
        [Description("DocumentAttributeDeleted")]
        DocumentAttributeDeleted = 105,
        /// <summary>
        /// SampleAnalysesCreated and SampleInfoCreated return to the Sc prefix in their codes,
        /// ScAnalysesCreated and ScInfoCreated.
        /// </summary>
        [Description("ScAnalysesCreated")]
        SampleAnalysesCreated = 106,
        [Description("ScInfoCreated")]
        SampleInfoCreated = 107,
        /// <summary>
        /// Values 108 to 131 are mostly status-change events coded as a short object prefix plus
        /// StatusChanged: Ch, Ic, Me, Pa, Pg, Rq, Sc, St, Rt, Ws, Ie, Ip, Mt, Pr, Pp and Au, with
        /// RqIc and SdIc for info cards, while ObjectStatusChanged (115) keeps the full word. The
        /// prefixes cannot be derived from the names, so each is read from its attribute.
        /// </summary>
        [Description("ChStatusChanged")]
        ChartStatusChanged = 108,
        [Description("ChartCreated")]
        ChartCreated = 109,
        [Description("ChartDatapointAssigned")]
        ChartDatapointAssigned = 110,
        /// <summary>
        /// The plain Ic prefix belongs to SampleInfoCardStatusChanged, while
        /// RequestInfoCardStatusChanged (119) is RqIc and StudyInfoCardStatusChanged (124) is SdIc,
        /// so a bare Ic code does not stand for info cards in general.
        /// </summary>
        [Description("IcStatusChanged")]
        SampleInfoCardStatusChanged = 111,
        [Description("MeStatusChanged")]
        MethodStatusChanged = 112,
        [Description("PaStatusChanged")]
        ParameterStatusChanged = 113,
        [Description("PgStatusChanged")]
        ParameterGroupStatusChanged = 114,
        [Description("ObjectStatusChanged")]
        ObjectStatusChanged = 115,
        [Description("ObjectCancelled")]
        ObjectCancelled = 116,
        [Description("ObjectDocumentLinked")]
        ObjectDocumentLinked = 117,
        [Description("ObjectDocumentRemoved")]
        ObjectDocumentRemoved = 118,
        [Description("RqIcStatusChanged")]
        RequestInfoCardStatusChanged = 119,
        [Description("RqStatusChanged")]
        RequestStatusChanged = 120,
        [Description("ScStatusChanged")]
        SampleStatusChanged = 121,
        /// <summary>
        /// St and Rt name SampleTypeStatusChanged and RequestTemplateStatusChanged; the matching
        /// created events, SampleType_Created (270) and RequestTemplate_Created (267), spell the
        /// names in full with an underscore.
        /// </summary>
        [Description("StStatusChanged")]
        SampleTypeStatusChanged = 122,
        [Description("RtStatusChanged")]
        RequestTemplateStatusChanged = 123,
        [Description("SdIcStatusChanged")]
        StudyInfoCardStatusChanged = 124,
        [Description("WsStatusChanged")]
        WorksheetStatusChanged = 125,
        /// <summary>
        /// InfoFieldDefinitionStatusChanged is Ie and InfoProfileStatusChanged is Ip, while
        /// InfoFieldDefinitionInserted (253) and INFOPROFILE_DELETED (252) use other spellings for
        /// the same objects.
        /// </summary>
        [Description("IeStatusChanged")]
        InfoFieldDefinitionStatusChanged = 126,
        [Description("IpStatusChanged")]
        InfoProfileStatusChanged = 127,
        /// <summary>
        /// MethodDefinitionStatusChanged is coded Mt and ParameterDefinitionStatusChanged Pr, but
        /// ParameterDefinitionUpdated (92) spells its name in full, and the deletions at 254 and
        /// 259 use upper case with underscores.
        /// </summary>
        [Description("MtStatusChanged")]
        MethodDefinitionStatusChanged = 128,
        [Description("PrStatusChanged")]
        ParameterDefinitionStatusChanged = 129,
        [Description("PpStatusChanged")]
        ParameterProfileStatusChanged = 130,
        /// <summary>
        /// AttributeStatusChanged is coded AuStatusChanged; the same Au appears in MaterialAuAdded,
        /// SpecificationAuAdded and the BillOfMaterialItemAu events, whose member names carry Au as
        /// well.
        /// </summary>
        [Description("AuStatusChanged")]
        AttributeStatusChanged = 131,
        [Description("MethodDetailsUpdated")]
        MethodDetailsUpdated = 132,
        /// <summary>
        /// RequestInRequest is coded RqRqCreated: the code says Created where the name does not, so
        /// searching member names for Created misses this event.
        /// </summary>
        [Description("RqRqCreated")]
        RequestInRequest = 133,
        /// <summary>
        /// Values 134 to 138 are cancellation events with short-prefixed codes (Rq, Sc, Pg, Pa,
        /// Me), distinct from the generic ObjectCancelled (116), which spells Object in full.
        /// </summary>
        [Description("RqCancelled")]
        RequestCancelled = 134,
        [Description("ScCancelled")]
        SampleCancelled = 135,
        [Description("PgCancelled")]
        ParameterGroupCancelled = 136,
        [Description("PaCancelled")]
        ParameterCancelled = 137,
        [Description("MeCancelled")]
        MethodCancelled = 138,
        [Description("WorksheetCreated")]
        WorksheetCreated = 139,
        [Description("PlateInfoCardCreated")]
        PlateInfoCardCreated = 140,
        /// <summary>
        /// WsSampleCreated keeps the Ws prefix in both name and code, unlike the worksheet events
        /// around it, which spell Worksheet in full.
        /// </summary>
        [Description("WsSampleCreated")]
        WsSampleCreated = 141,
        [Description("WorksheetUpdated")]
        WorksheetUpdated = 142,
        [Description("WorksheetMethodUpdated")]
        WorksheetMethodUpdated = 143,
        [Description("WorksheetCompleted")]
        WorksheetCompleted = 144,
        [Description("WorksheetMethodsAssigned")]
        WorksheetMethodsAssigned = 145,
        [Description("WorksheetMethodRemoved")]
        WorksheetMethodRemoved = 146,
        [Description("WorksheetSampleRemoved")]
        WorksheetSampleRemoved = 147,
        [Description("GSMInitializeObject")]
        GSMInitializeObject = 148,
        /// <summary>
        /// Workspace events use Wp, distinct from Ws for worksheets, so the two prefixes must not
        /// be swapped when matching or adding codes.
        /// </summary>
        [Description("WpStatusChanged")]
        WorkspaceStatusChanged = 149,
        [Description("WpContentChanged")]
        WorkspaceContentChanged = 150,
        /// <summary>
        /// Equipment codes from 151 to 155 shorten the name to Eq, and
        /// EquipmentConstantResultUpdated also shortens Constant to Ct; from 156 onward the
        /// equipment codes spell the names in full.
        /// </summary>
        [Description("EqCreated")]
        EquipmentCreated = 151,
        [Description("EqStatusChanged")]
        EquipmentStatusChanged = 152,
        [Description("EqUsed")]
        EquipmentUsed = 153,
        [Description("EqUsedForIntervention")]
        EquipmentUsedForIntervention = 154,
        [Description("EqCtResultUpdated")]
        EquipmentConstantResultUpdated = 155,
        /// <summary>
        /// The Executed members 156 to 158 and the plain members 159 to 161 follow the same order:
        /// upfront period, grace period, then the timeout itself. So 156 lines up with 159, 157
        /// with 160 and 158 with 161, and the last plain one is spelled TimedOut rather than
        /// TimeOut.
        /// </summary>
        [Description("EquipmentInterventionUpfrontPeriodReachedTimeOutExecuted")]
        EquipmentInterventionUpfrontPeriodReachedTimeOutExecuted = 156,
        [Description("EquipmentInterventionGracePeriodReachedTimeOutExecuted")]
        EquipmentInterventionGracePeriodReachedTimeOutExecuted = 157,
        [Description("EquipmentInterventionTimeOutExecuted")]
        EquipmentInterventionTimeOutExecuted = 158,
        [Description("EquipmentInterventionUpfrontPeriodReachedTimeOut")]
        EquipmentInterventionUpfrontPeriodReachedTimeOut = 159,
        [Description("EquipmentInterventionGracePeriodReachedTimeOut")]
        EquipmentInterventionGracePeriodReachedTimeOut = 160,
        [Description("EquipmentInterventionTimedOut")]
        EquipmentInterventionTimedOut = 161,
        [Description("EquipmentInterventionCreated")]
        EquipmentInterventionCreated = 162,
        [Description("EquipmentInterventionStarted")]
        EquipmentInterventionStarted = 163,
        [Description("EquipmentInterventionValidated")]
        EquipmentInterventionValidated = 164,
        [Description("EquipmentInterventionInvalidated")]
        EquipmentInterventionInvalidated = 165,
        [Description("EquipmentAssignedToEquipment")]
        EquipmentAssignedToEquipment = 166,
        [Description("EquipmentRemovedFromEquipment")]
        EquipmentRemovedFromEquipment = 167,
        /// <summary>
        /// WorksheetTypeStatusChanged is Wt and PlateTypeStatusChanged is Plt, a three-letter
        /// prefix, while plate status at 222 uses Pl.
        /// </summary>
        [Description("WtStatusChanged")]
        WorksheetTypeStatusChanged = 168,
        [Description("PltStatusChanged")]
        PlateTypeStatusChanged = 169,
        [Description("WorksheetInfoCardCreated")]
        WorksheetInfoCardCreated = 170,
        /// <summary>
        /// CustomEvent has a code equal to its name; the generic AttributeAdded, AttributeUpdated
        /// and AttributeRemoved that follow are separate values from the object-specific attribute
        /// events elsewhere.
        /// </summary>
        [Description("CustomEvent")]
        CustomEvent = 171,
        [Description("AttributeAdded")]
        AttributeAdded = 172,
        [Description("AttributeUpdated")]
        AttributeUpdated = 173,
        [Description("AttributeRemoved")]
        AttributeRemoved = 174,
        /// <summary>
        /// Material and specification attribute events spell Attribute in full for Updated and
        /// Deleted but use Au for the added case (MaterialAuAdded, SpecificationAuAdded), in both
        /// name and code.
        /// </summary>
        [Description("MaterialAttributeUpdated")]
        MaterialAttributeUpdated = 175,
        [Description("MaterialAuAdded")]
        MaterialAuAdded = 176,
        [Description("MaterialAttributeDeleted")]
        MaterialAttributeDeleted = 177,
        [Description("NonELRIVELMaterialDescTranslUpdated")]
        NonELRIVELMaterialDescTranslUpdated = 178,
        [Description("SpecificationAttributeUpdated")]
        SpecificationAttributeUpdated = 179,
        [Description("SpecificationAuAdded")]
        SpecificationAuAdded = 180,
        [Description("SpecificationAttributeDeleted")]
        SpecificationAttributeDeleted = 181,
        [Description("SpecificationCreated")]
        SpecificationCreated = 182,
        [Description("SpecificationStatusChanged")]
        SpecificationStatusChanged = 183,
        /// <summary>
        /// SpecificationInfoCardStatusChanged is coded SpIc, SpecificationAnalysesCreated
        /// SpAnalysesCreated and SpecificationInfoFieldCreated SpInfoFieldCreated, while
        /// SpecificationInfoFieldUpdated (187) spells its name in full.
        /// </summary>
        [Description("SpIcStatusChanged")]
        SpecificationInfoCardStatusChanged = 184,
        [Description("SpAnalysesCreated")]
        SpecificationAnalysesCreated = 185,
        [Description("SpInfoFieldCreated")]
        SpecificationInfoFieldCreated = 186,
        [Description("SpecificationInfoFieldUpdated")]
        SpecificationInfoFieldUpdated = 187,
        [Description("BomHeaderUpdated")]
        BomHeaderUpdated = 188,
        /// <summary>
        /// DeleteInfoCard and DeleteInfoCards are different values, 189 and 190, whose codes differ
        /// only by the final s.
        /// </summary>
        [Description("DeleteInfoCard")]
        DeleteInfoCard = 189,
        [Description("DeleteInfoCards")]
        DeleteInfoCards = 190,
        [Description("SpecificationCopied")]
        SpecificationCopied = 191,
        [Description("BillOfMaterialItemAuAdded")]
        BillOfMaterialItemAuAdded = 192,
        [Description("BillOfMaterialItemAuDeleted")]
        BillOfMaterialItemAuDeleted = 193,
        [Description("BillOfMaterialItemAuUpdated")]
        BillOfMaterialItemAuUpdated = 194,
        [Description("ExtendedEffectiveFromDate")]
        ExtendedEffectiveFromDate = 195,
        /// <summary>
        /// Three specification status events share a base name with different endings:
        /// SpecificationStatusChanged (183), SpecificationStatusChangedAutomatically (196) and
        /// SpecificationStatusChangedByTheUser (213), so only an exact code match tells them apart.
        /// </summary>
        [Description("SpecificationStatusChangedAutomatically")]
        SpecificationStatusChangedAutomatically = 196,
        [Description("SpecificationRejected")]
        SpecificationRejected = 197,
        [Description("EnquiryCreated")]
        EnquiryCreated = 198,
        [Description("EnquiryStatusChanged")]
        EnquiryStatusChanged = 199,
        /// <summary>
        /// EnquiryInfoCardStatusChanged is coded EnIc, while EnquiryCreated and
        /// EnquiryStatusChanged spell Enquiry in full.
        /// </summary>
        [Description("EnIcStatusChanged")]
        EnquiryInfoCardStatusChanged = 200,
        /// <summary>
        /// Here the member names say Assigned but the codes say Attached, for
        /// ObjectsAssignedToRequest, ObjectsAssignedToSample and
        /// SpecificationAssignedToSpecification (205); the Removed events beside them use the same
        /// word in name and code.
        /// </summary>
        [Description("ObjectsAttachedToRequest")]
        ObjectsAssignedToRequest = 201,
        [Description("ObjectsAttachedToSample")]
        ObjectsAssignedToSample = 202,
        [Description("ObjectsRemovedFromRequest")]
        ObjectsRemovedFromRequest = 203,
        [Description("SampleRemovedFromSample")]
        SampleRemovedFromSample = 204,
        [Description("SpecificationAttachedToSpecification")]
        SpecificationAssignedToSpecification = 205,
        [Description("SpecificationRemovedFromSpecification")]
        SpecificationRemovedFromSpecification = 206,
        [Description("DeleteSpecification")]
        DeleteSpecification = 207,
        [Description("SpecificationFrameChange")]
        SpecificationFrameChange = 208,
        [Description("CompetenceUpdated")]
        CompetenceUpdated = 209,
        [Description("ObjectMarkedForAssignment")]
        ObjectMarkedForAssignment = 210,
        [Description("TrainingExpired")]
        TrainingExpired = 211,
        [Description("ReplanTraining")]
        ReplanTraining = 212,
        [Description("SpecificationStatusChangedByTheUser")]
        SpecificationStatusChangedByTheUser = 213,
        [Description("SchedulerEventInfoCardCreated")]
        SchedulerEventInfoCardCreated = 214,
        [Description("SchEv InfoCardStatusChanged")]
        SchedulerEventInfoCardStatusChanged = 215,
        SchedulerEventStatusChanged = 216,
        [Description("SchStatusChanged")]
        SchedulerStatusChanged = 217,
        /// <summary>
        /// SchedulerTemplateStatusChange (218, code SchtStatusChanged) and
        /// SchedulerTemplateStatusChanged (220, code SchedulerTemplateStatusChanged) are two
        /// members whose names differ by one letter; each has its own value and code.
        /// </summary>
        [Description("SchtStatusChanged")]
        SchedulerTemplateStatusChange = 218,
        [Description("DeleteSchedulerEvent")]
        DeleteSchedulerEvent = 219,
        [Description("SchedulerTemplateStatusChanged")]
        SchedulerTemplateStatusChanged = 220,
        [Description("PlateCreated")]
        PlateCreated = 221,
        /// <summary>
        /// Plate codes use Pl, as in PlStatusChanged and PlSampleCreated, whereas
        /// PlateTypeStatusChanged uses Plt.
        /// </summary>
        [Description("PlStatusChanged")]
        PlateStatusChanged = 222,
        [Description("PlateCompleted")]
        PlateCompleted = 223,
        [Description("PlateUpdated")]
        PlateUpdated = 224,
        [Description("PlSampleCreated")]
        PlSampleCreated = 225,
        [Description("PlateSampleRemoved")]
        PlateSampleRemoved = 226,
        [Description("PlateCellRemoved")]
        PlateCellRemoved = 227,
        [Description("PlateSamplesAssigned")]
        PlateSamplesAssigned = 228,
        [Description("PlateRequestsAssigned")]
        PlateRequestsAssigned = 229,
        [Description("PlateSampleAssigned")]
        PlateSampleAssigned = 230,
        [Description("Registered")]
        Registered = 231,
        [Description("Unregistered")]
        Unregistered = 232,
        [Description("FormulationBuilderAfterSave")]
        FormulationBuilderAfterSave = 233,
        [Description("SpecificationFrameRefresh")]
        SpecificationFrameRefresh = 234,
        [Description("SpecificationCreateNewVersion")]
        SpecificationCreateNewVersion = 235,
        [Description("EtStatusChanged")]
        EventTemplateStatusChanged = 236,
        [Description("FrStatusChanged")]
        FrameStatusChanged = 237,
        /// <summary>
        /// CustomCalculationExecution (238) ends the block before the event manager's members, and
        /// the values carry on from 239 without a gap.
        /// </summary>
        [Description("CustomCalculationExecution")]
        CustomCalculationExecution = 238,
        /// <summary>
        /// The event types the event manager (011) raises and handles. Where its callers give no
        /// other code, the stored code is the member's name.
        /// </summary>
        [Description("AssignObject")]
        AssignObject = 239,
        /// <summary>
        /// The promotion events, values 240 to 243, exist once per object kind (attribute, chart,
        /// chart type, competence), each with its own code.
        /// </summary>
        [Description("AttributeLifecyclePromoted")]
        AttributeLifecyclePromoted = 240,
        [Description("ChartLifecyclePromoted")]
        ChartLifecyclePromoted = 241,
        [Description("ChartTypeLifecyclePromoted")]
        ChartTypeLifecyclePromoted = 242,
        [Description("CompetenceLifecyclePromoted")]
        CompetenceLifecyclePromoted = 243,
        [Description("ConsolidationComplete")]
        ConsolidationComplete = 244,
        /// <summary>
        /// Codes in upper case with underscores, such as this one and ENTITY_STATUS_CHANGE, use the
        /// same form as their member names and keep that exact text; ENTITY_STATUS_CHANGE ends in
        /// CHANGE, not CHANGED, in both.
        /// </summary>
        [Description("DOCUMENT_STATUS_CHANGED")]
        DOCUMENT_STATUS_CHANGED = 245,
        [Description("DeleteInfoField")]
        DeleteInfoField = 246,
        [Description("ENTITY_STATUS_CHANGE")]
        ENTITY_STATUS_CHANGE = 247,
        /// <summary>
        /// EQ_ASSIGNED2RESOURCE and EVENTTEMPLATE_ASSIGNED2RESOURCE write the digit 2 inside both
        /// the name and the code.
        /// </summary>
        [Description("EQ_ASSIGNED2RESOURCE")]
        EQ_ASSIGNED2RESOURCE = 248,
        [Description("EVENTTEMPLATE_ASSIGNED2RESOURCE")]
        EVENTTEMPLATE_ASSIGNED2RESOURCE = 249,
        [Description("FRAME_DELETED")]
        FRAME_DELETED = 250,
        [Description("ForceRefresh")]
        ForceRefresh = 251,
        [Description("INFOPROFILE_DELETED")]
        INFOPROFILE_DELETED = 252,
        [Description("InfoFieldDefinitionInserted")]
        InfoFieldDefinitionInserted = 253,
        [Description("METHODDEFINITION_DELETED")]
        METHODDEFINITION_DELETED = 254,
        /// <summary>
        /// MethodDeleted and MethodInserted (255, 256) and ParameterDeleted and ParameterInserted
        /// (261, 263) are separate from the definition deletions METHODDEFINITION_DELETED (254) and
        /// PARAMETERDEFINITION_DELETED (259).
        /// </summary>
        [Description("MethodDeleted")]
        MethodDeleted = 255,
        [Description("MethodInserted")]
        MethodInserted = 256,
        [Description("ObjectAttributeUpdated")]
        ObjectAttributeUpdated = 257,
        [Description("ObjectGroupKeyUpdated")]
        ObjectGroupKeyUpdated = 258,
        [Description("PARAMETERDEFINITION_DELETED")]
        PARAMETERDEFINITION_DELETED = 259,
        [Description("PARAMETERPROFILE_DELETED")]
        PARAMETERPROFILE_DELETED = 260,
        [Description("ParameterDeleted")]
        ParameterDeleted = 261,
        [Description("ParameterGroupDeleted")]
        ParameterGroupDeleted = 262,
        [Description("ParameterInserted")]
        ParameterInserted = 263,
        /// <summary>
        /// PlIc, like WsIc (283) and the other info-card status codes, joins an object prefix to
        /// Ic.
        /// </summary>
        [Description("PlIcStatusChanged")]
        PlateInfoCardStatusChanged = 264,
        [Description("PlateType_Created")]
        PlateType_Created = 265,
        [Description("RequestDeleted")]
        RequestDeleted = 266,
        /// <summary>
        /// RequestTemplate_Created, SampleType_Created, SchedulerEvent_Created and
        /// Scheduler_Created keep an underscore before Created in name and code; Scheduler_Created
        /// (273) is a different value from SchedulerCreated (90).
        /// </summary>
        [Description("RequestTemplate_Created")]
        RequestTemplate_Created = 267,
        [Description("SampleDeleted")]
        SampleDeleted = 268,
        [Description("SampleParameterGroupInserted")]
        SampleParameterGroupInserted = 269,
        [Description("SampleType_Created")]
        SampleType_Created = 270,
        [Description("SchedulerEvent_Created")]
        SchedulerEvent_Created = 271,
        [Description("SchedulerTemplateActivated")]
        SchedulerTemplateActivated = 272,
        [Description("Scheduler_Created")]
        Scheduler_Created = 273,
        [Description("SignIn")]
        SignIn = 274,
        [Description("SignOut")]
        SignOut = 275,
        [Description("SpecificationActivated")]
        SpecificationActivated = 276,
        [Description("SpecificationInfoCardActivated")]
        SpecificationInfoCardActivated = 277,
        [Description("StateChanged")]
        StateChanged = 278,
        [Description("UserActivated")]
        UserActivated = 279,
        /// <summary>
        /// WorkflowChangeStatus is a member of its own, apart from WorkflowStatusChanged (5); the
        /// two codes differ in word order.
        /// </summary>
        [Description("WorkflowChangeStatus")]
        WorkflowChangeStatus = 280,
        [Description("WorkflowInfoCardActivated")]
        WorkflowInfoCardActivated = 281,
        [Description("WorksheetDeleted")]
        WorksheetDeleted = 282,
        [Description("WsIcStatusChanged")]
        WorksheetInfoCardStatusChanged = 283,
        /// <summary>
        /// WorksheetMethodAssigned (284) and WorksheetMethodsAssigned (145) differ only by the s in
        /// Methods and are separate values.
        /// </summary>
        [Description("WorksheetMethodAssigned")]
        WorksheetMethodAssigned = 284,
        [Description("WorksheetMethodResultUpdated")]
        WorksheetMethodResultUpdated = 285,

        // Events the business layer (016) raises, numbered on from the last stored one; each code is its name.
        /// <summary>
        /// Add
        /// </summary>
        [Description("Add")]
        Add = 286,
        /// <summary>
        /// Add Specification Group
        /// </summary>
        [Description("AddSpecificationGroup")]
        AddSpecificationGroup = 287,
        /// <summary>
        /// Add User Task
        /// </summary>
        [Description("AddUserTask")]
        AddUserTask = 288,
        /// <summary>
        /// Add Version
        /// </summary>
        [Description("AddVersion")]
        AddVersion = 289,
        /// <summary>
        /// Approve
        /// </summary>
        [Description("Approve")]
        Approve = 290,
        /// <summary>
        /// Calculate Critical Tasks Event
        /// </summary>
        [Description("CalculateCriticalTasksEvent")]
        CalculateCriticalTasksEvent = 291,
        /// <summary>
        /// Calculate Working Avg Day Log
        /// </summary>
        [Description("CalculateWorkingAvgDayLog")]
        CalculateWorkingAvgDayLog = 292,
        /// <summary>
        /// Calculate Working Days Log
        /// </summary>
        [Description("CalculateWorkingDaysLog")]
        CalculateWorkingDaysLog = 293,
        /// <summary>
        /// Canceled Configuration Element Activation
        /// </summary>
        [Description("CanceledConfigurationElementActivation")]
        CanceledConfigurationElementActivation = 294,
        /// <summary>
        /// Change Life Cycle State
        /// </summary>
        [Description("ChangeLifeCycleState")]
        ChangeLifeCycleState = 295,
        /// <summary>
        /// Changes In Assignment
        /// </summary>
        [Description("ChangesInAssignment")]
        ChangesInAssignment = 296,
        /// <summary>
        /// Competence Training Differences
        /// </summary>
        [Description("CompetenceTrainingDifferences")]
        CompetenceTrainingDifferences = 297,
        /// <summary>
        /// Complete
        /// </summary>
        [Description("Complete")]
        Complete = 298,
        /// <summary>
        /// Copy Document
        /// </summary>
        [Description("CopyDocument")]
        CopyDocument = 299,
        /// <summary>
        /// Copy Parameter
        /// </summary>
        [Description("CopyParameter")]
        CopyParameter = 300,
        /// <summary>
        /// Delete Plate Info Fields
        /// </summary>
        [Description("DeletePlateInfoFields")]
        DeletePlateInfoFields = 301,
        /// <summary>
        /// Edit
        /// </summary>
        [Description("Edit")]
        Edit = 302,
        /// <summary>
        /// Edit Version
        /// </summary>
        [Description("EditVersion")]
        EditVersion = 303,
        /// <summary>
        /// Equipment Sample Created By Intervention
        /// </summary>
        [Description("EquipmentSampleCreatedByIntervention")]
        EquipmentSampleCreatedByIntervention = 304,
        /// <summary>
        /// Equipment Used For Intervention Sample
        /// </summary>
        [Description("EquipmentUsedForInterventionSample")]
        EquipmentUsedForInterventionSample = 305,
        /// <summary>
        /// IC II Updated
        /// </summary>
        [Description("IC_II_UPDATED")]
        IC_II_UPDATED = 306,
        /// <summary>
        /// Import Attachment
        /// </summary>
        [Description("ImportAttachment")]
        ImportAttachment = 307,
        /// <summary>
        /// Info Field Overruled Info Card
        /// </summary>
        [Description("InfoFieldOverruledInfoCard")]
        InfoFieldOverruledInfoCard = 308,
        /// <summary>
        /// Info Field Revision Created
        /// </summary>
        [Description("InfoFieldRevisionCreated")]
        InfoFieldRevisionCreated = 309,
        /// <summary>
        /// Info Value Changed
        /// </summary>
        [Description("INFO_VALUE_CHANGED")]
        INFO_VALUE_CHANGED = 310,
        /// <summary>
        /// Insert Document Header
        /// </summary>
        [Description("InsertDocumentHeader")]
        InsertDocumentHeader = 311,
        /// <summary>
        /// Insert Plate Info Fields
        /// </summary>
        [Description("InsertPlateInfoFields")]
        InsertPlateInfoFields = 312,
        /// <summary>
        /// IWF Tasks Assign To Committee
        /// </summary>
        [Description("IWFTasksAssignToCommittee")]
        IWFTasksAssignToCommittee = 313,
        /// <summary>
        /// IWF Tasks Assign To Committee By Scenario
        /// </summary>
        [Description("IWFTasksAssignToCommitteeByScenario")]
        IWFTasksAssignToCommitteeByScenario = 314,
        /// <summary>
        /// Parameter Value Entry
        /// </summary>
        [Description("ParameterValueEntry")]
        ParameterValueEntry = 315,
        /// <summary>
        /// Photo Canceled
        /// </summary>
        [Description("PhotoCanceled")]
        PhotoCanceled = 316,
        /// <summary>
        /// Reanalyse On Transition
        /// </summary>
        [Description("ReanalyseOnTransition")]
        ReanalyseOnTransition = 317,
        /// <summary>
        /// Remove Assigned Request Specification
        /// </summary>
        [Description("RemoveAssignedRequestSpecification")]
        RemoveAssignedRequestSpecification = 318,
        /// <summary>
        /// Request Sample Changed
        /// </summary>
        [Description("RequestSampleChanged")]
        RequestSampleChanged = 319,
        /// <summary>
        /// Requirements Canceled
        /// </summary>
        [Description("RequirementsCanceled")]
        RequirementsCanceled = 320,
        /// <summary>
        /// Sample Created In Sample Plan
        /// </summary>
        [Description("SampleCreatedInSamplePlan")]
        SampleCreatedInSamplePlan = 321,
        /// <summary>
        /// Sample Details Created
        /// </summary>
        [Description("SampleDetailsCreated")]
        SampleDetailsCreated = 322,
        /// <summary>
        /// Scoring Canceled
        /// </summary>
        [Description("ScoringCanceled")]
        ScoringCanceled = 323,
        /// <summary>
        /// Scoring Measure Canceled
        /// </summary>
        [Description("ScoringMeasureCanceled")]
        ScoringMeasureCanceled = 324,
        /// <summary>
        /// Scoring Text Canceled
        /// </summary>
        [Description("ScoringTextCanceled")]
        ScoringTextCanceled = 325,
        /// <summary>
        /// Submit
        /// </summary>
        [Description("Submit")]
        Submit = 326,
        /// <summary>
        /// Test Plan Item Assigned
        /// </summary>
        [Description("TestPlanItemAssigned")]
        TestPlanItemAssigned = 327,
        /// <summary>
        /// Update Manually Added Info Card
        /// </summary>
        [Description("UpdateManuallyAddedInfoCard")]
        UpdateManuallyAddedInfoCard = 328,
        /// <summary>
        /// Update Plate Info Fields
        /// </summary>
        [Description("UpdatePlateInfoFields")]
        UpdatePlateInfoFields = 329,
        /// <summary>
        /// Update Sample Info Data
        /// </summary>
        [Description("UpdateSampleInfoData")]
        UpdateSampleInfoData = 330,
        /// <summary>
        /// Update Specification Group
        /// </summary>
        [Description("UpdateSpecificationGroup")]
        UpdateSpecificationGroup = 331,
        /// <summary>
        /// Update User Task
        /// </summary>
        [Description("UpdateUserTask")]
        UpdateUserTask = 332,
        /// <summary>
        /// Glossary synchronisation (019): a versioned object was transferred into this database.
        /// </summary>
        [Description("OBJECT_TRANSFER_COMPLETED")]
        OBJECT_TRANSFER_COMPLETED = 333,
        /// <summary>
        /// Glossary synchronisation (019): an unversioned object was transferred into this database.
        /// </summary>
        [Description("LoadedFromEF")]
        LoadedFromEF = 334,
        /// <summary>
        /// Formulation builder (009), specification info cards, life cycle and material import (020): codes as the names.
        /// </summary>
        [Description("LoadFwbAddedToBuilder")] LoadFwbAddedToBuilder = 335,
        /// <summary>
        /// CopyAccessRights and BeforeLifeCycleChange continue the numbering; BeforeLifeCycleChange
        /// is a separate value from ChangeLifeCycleState (295).
        /// </summary>
        [Description("CopyAccessRights")] CopyAccessRights = 336,
        [Description("BeforeLifeCycleChange")] BeforeLifeCycleChange = 337,
        /// <summary>
        /// MATERIAL_REIMPORTED is the last member, at 338, and has no trailing comma, so adding a
        /// member after it means adding a comma here; the next unused value is 339.
        /// </summary>
        [Description("MATERIAL_REIMPORTED")] MATERIAL_REIMPORTED = 338
    }
}
