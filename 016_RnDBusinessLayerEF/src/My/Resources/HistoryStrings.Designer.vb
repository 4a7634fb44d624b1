Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class HistoryStrings

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("RnD.BusinessLayer.EF.HistoryStrings", GetType(HistoryStrings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property AddedComment() As String
            Get
                Return ResourceManager.GetString("AddedComment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AddedInfoFieldDefinitionWithDocumentList() As String
            Get
                Return ResourceManager.GetString("AddedInfoFieldDefinitionWithDocumentList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AddedMethodCellWithDocumentList() As String
            Get
                Return ResourceManager.GetString("AddedMethodCellWithDocumentList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AllergenCopied() As String
            Get
                Return ResourceManager.GetString("AllergenCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AllergenCreated() As String
            Get
                Return ResourceManager.GetString("AllergenCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AllergenTransferred() As String
            Get
                Return ResourceManager.GetString("AllergenTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AllergenUpdated() As String
            Get
                Return ResourceManager.GetString("AllergenUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeCopied() As String
            Get
                Return ResourceManager.GetString("AttributeCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeCreated() As String
            Get
                Return ResourceManager.GetString("AttributeCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeUpdated() As String
            Get
                Return ResourceManager.GetString("AttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeValueListCreated() As String
            Get
                Return ResourceManager.GetString("AttributeValueListCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeValueListUpdated() As String
            Get
                Return ResourceManager.GetString("AttributeValueListUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AttributeVersionCreated() As String
            Get
                Return ResourceManager.GetString("AttributeVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BillOfMaterialItemAttributeAdded() As String
            Get
                Return ResourceManager.GetString("BillOfMaterialItemAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BillOfMaterialItemAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("BillOfMaterialItemAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BillOfMaterialItemAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("BillOfMaterialItemAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BomHeaderAdded() As String
            Get
                Return ResourceManager.GetString("BomHeaderAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BomHeaderDeleted() As String
            Get
                Return ResourceManager.GetString("BomHeaderDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BomHeaderLayoutDetailsAdded() As String
            Get
                Return ResourceManager.GetString("BomHeaderLayoutDetailsAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BomHeaderLayoutDetailsRemoved() As String
            Get
                Return ResourceManager.GetString("BomHeaderLayoutDetailsRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BomHeaderLayoutDetailsUpdated() As String
            Get
                Return ResourceManager.GetString("BomHeaderLayoutDetailsUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BomHeaderUpdated() As String
            Get
                Return ResourceManager.GetString("BomHeaderUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BomItemAdded() As String
            Get
                Return ResourceManager.GetString("BomItemAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BomItemDeleted() As String
            Get
                Return ResourceManager.GetString("BomItemDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BomItemUpdated() As String
            Get
                Return ResourceManager.GetString("BomItemUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartCreated() As String
            Get
                Return ResourceManager.GetString("ChartCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeAssigned() As String
            Get
                Return ResourceManager.GetString("ChartTypeAssigned", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeAttributeAdded() As String
            Get
                Return ResourceManager.GetString("ChartTypeAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("ChartTypeAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("ChartTypeAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeCopied() As String
            Get
                Return ResourceManager.GetString("ChartTypeCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeCreated() As String
            Get
                Return ResourceManager.GetString("ChartTypeCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeRemoved() As String
            Get
                Return ResourceManager.GetString("ChartTypeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeStyleAdded() As String
            Get
                Return ResourceManager.GetString("ChartTypeStyleAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeStyleRemoved() As String
            Get
                Return ResourceManager.GetString("ChartTypeStyleRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeStyleUpdated() As String
            Get
                Return ResourceManager.GetString("ChartTypeStyleUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeTransferred() As String
            Get
                Return ResourceManager.GetString("ChartTypeTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeUpdated() As String
            Get
                Return ResourceManager.GetString("ChartTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChartTypeVersionCreated() As String
            Get
                Return ResourceManager.GetString("ChartTypeVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClientRegistered() As String
            Get
                Return ResourceManager.GetString("ClientRegistered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClientUnregistered() As String
            Get
                Return ResourceManager.GetString("ClientUnregistered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Commented() As String
            Get
                Return ResourceManager.GetString("Commented", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CompetenceCopied() As String
            Get
                Return ResourceManager.GetString("CompetenceCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CompetenceCreated() As String
            Get
                Return ResourceManager.GetString("CompetenceCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CompetenceUpdated() As String
            Get
                Return ResourceManager.GetString("CompetenceUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ComponentFunctionAdded() As String
            Get
                Return ResourceManager.GetString("ComponentFunctionAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ComponentFunctionDeleted() As String
            Get
                Return ResourceManager.GetString("ComponentFunctionDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ComponentFunctionTransferred() As String
            Get
                Return ResourceManager.GetString("ComponentFunctionTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ComponentGroupAdded() As String
            Get
                Return ResourceManager.GetString("ComponentGroupAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ComponentGroupDeleted() As String
            Get
                Return ResourceManager.GetString("ComponentGroupDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ComponentGroupTransferred() As String
            Get
                Return ResourceManager.GetString("ComponentGroupTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ComponentTransferred() As String
            Get
                Return ResourceManager.GetString("ComponentTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContactAttributeAdded() As String
            Get
                Return ResourceManager.GetString("ContactAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContactAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("ContactAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContactAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("ContactAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContactCreated() As String
            Get
                Return ResourceManager.GetString("ContactCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContactUpdated() As String
            Get
                Return ResourceManager.GetString("ContactUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContextCreated() As String
            Get
                Return ResourceManager.GetString("ContextCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreatedInfoFieldWithDocumentList() As String
            Get
                Return ResourceManager.GetString("CreatedInfoFieldWithDocumentList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreatedMethodCellWithDocumentList() As String
            Get
                Return ResourceManager.GetString("CreatedMethodCellWithDocumentList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentAdded() As String
            Get
                Return ResourceManager.GetString("DocumentAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("DocumentAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("DocumentAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentAuAdded() As String
            Get
                Return ResourceManager.GetString("DocumentAuAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentCreated() As String
            Get
                Return ResourceManager.GetString("DocumentCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloaded() As String
            Get
                Return ResourceManager.GetString("DocumentDownloaded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromEvInfoFieldDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromEvInfoFieldDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromInfoField() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromInfoField", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromInfoFieldDefinition() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromInfoFieldDefinition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromInfoFieldDefinitionDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromInfoFieldDefinitionDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromMeCell() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromMeCell", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromMeCellDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromMeCellDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromMtCellDefinition() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromMtCellDefinition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromMtCellDefinitionDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromMtCellDefinitionDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromPlInfoFieldDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromPlInfoFieldDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromRqInfoFieldDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromRqInfoFieldDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromScInfoFieldDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromScInfoFieldDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromSpInfoFieldDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromSpInfoFieldDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromWfInfoFieldDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromWfInfoFieldDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentDownloadedFromWsInfoFieldDetailed() As String
            Get
                Return ResourceManager.GetString("DocumentDownloadedFromWsInfoFieldDetailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentUpdated() As String
            Get
                Return ResourceManager.GetString("DocumentUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentUploaded() As String
            Get
                Return ResourceManager.GetString("DocumentUploaded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DocumentVersionCreated() As String
            Get
                Return ResourceManager.GetString("DocumentVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ElectronicSignatureFailed() As String
            Get
                Return ResourceManager.GetString("ElectronicSignatureFailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ElectronicSignatureSucceded() As String
            Get
                Return ResourceManager.GetString("ElectronicSignatureSucceded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnquiryAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("EnquiryAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnquiryAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("EnquiryAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnquiryAuAdded() As String
            Get
                Return ResourceManager.GetString("EnquiryAuAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnquiryComponentAttributeAdded() As String
            Get
                Return ResourceManager.GetString("EnquiryComponentAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnquiryComponentAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("EnquiryComponentAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnquiryComponentAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("EnquiryComponentAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnquiryComponentCreated() As String
            Get
                Return ResourceManager.GetString("EnquiryComponentCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnquiryCreated() As String
            Get
                Return ResourceManager.GetString("EnquiryCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnquiryInfoCardCreated() As String
            Get
                Return ResourceManager.GetString("EnquiryInfoCardCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EqCtMtSave() As String
            Get
                Return ResourceManager.GetString("EqCtMtSave", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentAdded() As String
            Get
                Return ResourceManager.GetString("EquipmentAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentAttributeAdded() As String
            Get
                Return ResourceManager.GetString("EquipmentAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("EquipmentAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("EquipmentAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentChildUpdated() As String
            Get
                Return ResourceManager.GetString("EquipmentChildUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentConstantAdded() As String
            Get
                Return ResourceManager.GetString("EquipmentConstantAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentConstantRemoved() As String
            Get
                Return ResourceManager.GetString("EquipmentConstantRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentConstantUpdated() As String
            Get
                Return ResourceManager.GetString("EquipmentConstantUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentCreated() As String
            Get
                Return ResourceManager.GetString("EquipmentCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentDetailedPropertyAdded() As String
            Get
                Return ResourceManager.GetString("EquipmentDetailedPropertyAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentDetailedPropertyRemoved() As String
            Get
                Return ResourceManager.GetString("EquipmentDetailedPropertyRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentDetailedPropertyUpdated() As String
            Get
                Return ResourceManager.GetString("EquipmentDetailedPropertyUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionAdded() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionAddedSimple() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionAddedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionCreatedWithSampleType() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionCreatedWithSampleType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionInvalidated() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionInvalidated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionInvalidatedWithSampleType() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionInvalidatedWithSampleType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionRemoved() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionStartedManuallyWithoutSampleType() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionStartedManuallyWithoutSampleType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionStartedManuallyWithSampleType() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionStartedManuallyWithSampleType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionStartedWithoutSampleType() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionStartedWithoutSampleType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionStartedWithSampleType() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionStartedWithSampleType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionUpdated() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionUpdatedSimple() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionUpdatedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionValidated() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionValidated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentInterventionValidatedSimple() As String
            Get
                Return ResourceManager.GetString("EquipmentInterventionValidatedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentRemoved() As String
            Get
                Return ResourceManager.GetString("EquipmentRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentTypeAdded() As String
            Get
                Return ResourceManager.GetString("EquipmentTypeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentTypeRemoved() As String
            Get
                Return ResourceManager.GetString("EquipmentTypeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EquipmentUpdated() As String
            Get
                Return ResourceManager.GetString("EquipmentUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EvaluateSampleMethodDetails() As String
            Get
                Return ResourceManager.GetString("EvaluateSampleMethodDetails", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EventTemplateAttributeAdded() As String
            Get
                Return ResourceManager.GetString("EventTemplateAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EventTemplateAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("EventTemplateAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EventTemplateAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("EventTemplateAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EventTemplateCopied() As String
            Get
                Return ResourceManager.GetString("EventTemplateCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EventTemplateCreated() As String
            Get
                Return ResourceManager.GetString("EventTemplateCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EventTemplateTransferred() As String
            Get
                Return ResourceManager.GetString("EventTemplateTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EventTemplateUpdated() As String
            Get
                Return ResourceManager.GetString("EventTemplateUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EventTemplateVersionCreated() As String
            Get
                Return ResourceManager.GetString("EventTemplateVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExtendedEffectiveFromDate() As String
            Get
                Return ResourceManager.GetString("ExtendedEffectiveFromDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulationLayoutAdded() As String
            Get
                Return ResourceManager.GetString("FormulationLayoutAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulationLayoutRemoved() As String
            Get
                Return ResourceManager.GetString("FormulationLayoutRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchAttributeAdded() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchAttributeAddedPlusRemove() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchAttributeAddedPlusRemove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchCalculatedParameterAdded() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchCalculatedParameterAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchCalculatedParameterAddedPlusRemove() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchCalculatedParameterAddedPlusRemove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchCalculatedParameterDeleted() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchCalculatedParameterDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchCalculatedParameterFormulaUpdated() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchCalculatedParameterFormulaUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchColumnAdded() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchColumnAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchColumnAddedPlusRemove() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchColumnAddedPlusRemove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchColumnDeleted() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchColumnDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchColumnMoved() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchColumnMoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchColumnMovedPlusRemoveObject() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchColumnMovedPlusRemoveObject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchColumnPropertyUpdated() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchColumnPropertyUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchComponentAdded() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchComponentAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchComponentDeleted() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchComponentDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchComponentUpdated() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchComponentUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchFavoriteAdded() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchFavoriteAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchFavoriteDeleted() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchFavoriteDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchFavoriteUpdated() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchFavoriteUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchMaterialAdded() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchMaterialAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchMaterialDeleted() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchMaterialDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchMaterialRefreshed() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchMaterialRefreshed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchMaterialUpdated() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchMaterialUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchParameterAdded() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchParameterAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchParameterAddedPlusRemove() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchParameterAddedPlusRemove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchParameterDeleted() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchParameterDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchParameterUpdated() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchParameterUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchPriceAdded() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchPriceAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchPriceAddedPlusRemove() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchPriceAddedPlusRemove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchPriceDeleted() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchPriceDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchPriceUpdated() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchPriceUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormulaWorkbenchStandardColumnDeleted() As String
            Get
                Return ResourceManager.GetString("FormulaWorkbenchStandardColumnDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameAttributeAdded() As String
            Get
                Return ResourceManager.GetString("FrameAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("FrameAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("FrameAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameContextCreated() As String
            Get
                Return ResourceManager.GetString("FrameContextCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameCopied() As String
            Get
                Return ResourceManager.GetString("FrameCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameCreated() As String
            Get
                Return ResourceManager.GetString("FrameCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameInfoProfileAdded() As String
            Get
                Return ResourceManager.GetString("FrameInfoProfileAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameInfoProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("FrameInfoProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameInfoProfileAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("FrameInfoProfileAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameInfoProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("FrameInfoProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameInfoProfileDeleted() As String
            Get
                Return ResourceManager.GetString("FrameInfoProfileDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameInfoProfileUpdated() As String
            Get
                Return ResourceManager.GetString("FrameInfoProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameTransferred() As String
            Get
                Return ResourceManager.GetString("FrameTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameUpdated() As String
            Get
                Return ResourceManager.GetString("FrameUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FrameVersionCreated() As String
            Get
                Return ResourceManager.GetString("FrameVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FunctionCopied() As String
            Get
                Return ResourceManager.GetString("FunctionCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FunctionCreated() As String
            Get
                Return ResourceManager.GetString("FunctionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FunctionUpdated() As String
            Get
                Return ResourceManager.GetString("FunctionUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property GroupCopied() As String
            Get
                Return ResourceManager.GetString("GroupCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property GroupCreated() As String
            Get
                Return ResourceManager.GetString("GroupCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property GroupUpdated() As String
            Get
                Return ResourceManager.GetString("GroupUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoCardAttributeAdded() As String
            Get
                Return ResourceManager.GetString("InfoCardAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoCardAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("InfoCardAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoCardAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("InfoCardAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldComponentAdded() As String
            Get
                Return ResourceManager.GetString("InfoFieldComponentAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldComponentAllergenAdded() As String
            Get
                Return ResourceManager.GetString("InfoFieldComponentAllergenAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldComponentAllergenRemoved() As String
            Get
                Return ResourceManager.GetString("InfoFieldComponentAllergenRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldComponentRemoved() As String
            Get
                Return ResourceManager.GetString("InfoFieldComponentRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldComponentUpdated() As String
            Get
                Return ResourceManager.GetString("InfoFieldComponentUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefAttributeAdded() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefCreated() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefinitionCopied() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefinitionCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefinitionDocumentAddedToList() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefinitionDocumentAddedToList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefinitionDocumentListUpdated() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefinitionDocumentListUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefinitionDocumentRemovedFromList() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefinitionDocumentRemovedFromList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefUpdated() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDefVersionCreated() As String
            Get
                Return ResourceManager.GetString("InfoFieldDefVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDocumentAddedToList() As String
            Get
                Return ResourceManager.GetString("InfoFieldDocumentAddedToList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDocumentListUpdated() As String
            Get
                Return ResourceManager.GetString("InfoFieldDocumentListUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldDocumentRemovedFromList() As String
            Get
                Return ResourceManager.GetString("InfoFieldDocumentRemovedFromList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldLayoutAdded() As String
            Get
                Return ResourceManager.GetString("InfoFieldLayoutAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldLayoutDefaulted() As String
            Get
                Return ResourceManager.GetString("InfoFieldLayoutDefaulted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldLayoutDeleted() As String
            Get
                Return ResourceManager.GetString("InfoFieldLayoutDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoFieldUpdated() As String
            Get
                Return ResourceManager.GetString("InfoFieldUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("InfoProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("InfoProfileAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("InfoProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileCopied() As String
            Get
                Return ResourceManager.GetString("InfoProfileCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileCreated() As String
            Get
                Return ResourceManager.GetString("InfoProfileCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileInfoFieldDefAdded() As String
            Get
                Return ResourceManager.GetString("InfoProfileInfoFieldDefAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileInfoFieldDefAttributeAdded() As String
            Get
                Return ResourceManager.GetString("InfoProfileInfoFieldDefAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileInfoFieldDefAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("InfoProfileInfoFieldDefAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileInfoFieldDefAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("InfoProfileInfoFieldDefAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileInfoFieldDefUpdated() As String
            Get
                Return ResourceManager.GetString("InfoProfileInfoFieldDefUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileInfoFieldDeRemoved() As String
            Get
                Return ResourceManager.GetString("InfoProfileInfoFieldDeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileUpdated() As String
            Get
                Return ResourceManager.GetString("InfoProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InfoProfileVersionCreated() As String
            Get
                Return ResourceManager.GetString("InfoProfileVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsAdded() As String
            Get
                Return ResourceManager.GetString("IpIePsAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsAlrdyAdded() As String
            Get
                Return ResourceManager.GetString("IpIePsAlrdyAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsAuAdded() As String
            Get
                Return ResourceManager.GetString("IpIePsAuAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsAuDeleted() As String
            Get
                Return ResourceManager.GetString("IpIePsAuDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsAuUpdated() As String
            Get
                Return ResourceManager.GetString("IpIePsAuUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsDaAdded() As String
            Get
                Return ResourceManager.GetString("IpIePsDaAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsDaDeleted() As String
            Get
                Return ResourceManager.GetString("IpIePsDaDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsDaUpdated() As String
            Get
                Return ResourceManager.GetString("IpIePsDaUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsRemoved() As String
            Get
                Return ResourceManager.GetString("IpIePsRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IpIePsUpdated() As String
            Get
                Return ResourceManager.GetString("IpIePsUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayoutCopied() As String
            Get
                Return ResourceManager.GetString("LayoutCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayoutCreated() As String
            Get
                Return ResourceManager.GetString("LayoutCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayoutDetailsAdded() As String
            Get
                Return ResourceManager.GetString("LayoutDetailsAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayoutDetailsRemoved() As String
            Get
                Return ResourceManager.GetString("LayoutDetailsRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayoutDetailsUpdated() As String
            Get
                Return ResourceManager.GetString("LayoutDetailsUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayoutTransferred() As String
            Get
                Return ResourceManager.GetString("LayoutTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleActionFunctionAdded() As String
            Get
                Return ResourceManager.GetString("LifeCycleActionFunctionAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleActionFunctionRemoved() As String
            Get
                Return ResourceManager.GetString("LifeCycleActionFunctionRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleCopied() As String
            Get
                Return ResourceManager.GetString("LifeCycleCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleCreated() As String
            Get
                Return ResourceManager.GetString("LifeCycleCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleFunctionalAccessRightAdded() As String
            Get
                Return ResourceManager.GetString("LifeCycleFunctionalAccessRightAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleFunctionalAccessRightAnyFlagSet() As String
            Get
                Return ResourceManager.GetString("LifeCycleFunctionalAccessRightAnyFlagSet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleFunctionalAccessRightAssignedToUser() As String
            Get
                Return ResourceManager.GetString("LifeCycleFunctionalAccessRightAssignedToUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleFunctionalAccessRightAssignedToUserProfile() As String
            Get
                Return ResourceManager.GetString("LifeCycleFunctionalAccessRightAssignedToUserProfile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleFunctionalAccessRightDynamicFunctionAdded() As String
            Get
                Return ResourceManager.GetString("LifeCycleFunctionalAccessRightDynamicFunctionAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleFunctionalAccessRightDynamicFunctionUpdated() As String
            Get
                Return ResourceManager.GetString("LifeCycleFunctionalAccessRightDynamicFunctionUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleFunctionalAccessRightRemoved() As String
            Get
                Return ResourceManager.GetString("LifeCycleFunctionalAccessRightRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleFunctionalAccessRightUnassignedFromUser() As String
            Get
                Return ResourceManager.GetString("LifeCycleFunctionalAccessRightUnassignedFromUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleFunctionalAccessRightUnassignedFromUserProfile() As String
            Get
                Return ResourceManager.GetString("LifeCycleFunctionalAccessRightUnassignedFromUserProfile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleLifeCycleTypeAdded() As String
            Get
                Return ResourceManager.GetString("LifeCycleLifeCycleTypeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleLifeCycleTypeRemoved() As String
            Get
                Return ResourceManager.GetString("LifeCycleLifeCycleTypeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleStatusAdded() As String
            Get
                Return ResourceManager.GetString("LifeCycleStatusAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleStatusRemoved() As String
            Get
                Return ResourceManager.GetString("LifeCycleStatusRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleStatusUpdated() As String
            Get
                Return ResourceManager.GetString("LifeCycleStatusUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleTransitionAdded() As String
            Get
                Return ResourceManager.GetString("LifeCycleTransitionAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleTransitionRemoved() As String
            Get
                Return ResourceManager.GetString("LifeCycleTransitionRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleTransitionUpdated() As String
            Get
                Return ResourceManager.GetString("LifeCycleTransitionUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleUpdated() As String
            Get
                Return ResourceManager.GetString("LifeCycleUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LifeCycleVersionCreated() As String
            Get
                Return ResourceManager.GetString("LifeCycleVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationAllergenAdded() As String
            Get
                Return ResourceManager.GetString("LocationAllergenAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationAllergenDeleted() As String
            Get
                Return ResourceManager.GetString("LocationAllergenDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationCopied() As String
            Get
                Return ResourceManager.GetString("LocationCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationCreated() As String
            Get
                Return ResourceManager.GetString("LocationCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationImportedFromERP() As String
            Get
                Return ResourceManager.GetString("LocationImportedFromERP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationLinkAdded() As String
            Get
                Return ResourceManager.GetString("LocationLinkAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationLinkDeleted() As String
            Get
                Return ResourceManager.GetString("LocationLinkDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationLinkModified() As String
            Get
                Return ResourceManager.GetString("LocationLinkModified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationTransferred() As String
            Get
                Return ResourceManager.GetString("LocationTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationTypeCopied() As String
            Get
                Return ResourceManager.GetString("LocationTypeCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationTypeCreated() As String
            Get
                Return ResourceManager.GetString("LocationTypeCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationTypeTransferred() As String
            Get
                Return ResourceManager.GetString("LocationTypeTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationTypeUpdated() As String
            Get
                Return ResourceManager.GetString("LocationTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LocationUpdated() As String
            Get
                Return ResourceManager.GetString("LocationUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MaterialAttributeAdded() As String
            Get
                Return ResourceManager.GetString("MaterialAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MaterialAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("MaterialAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MaterialAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("MaterialAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MaterialCreated() As String
            Get
                Return ResourceManager.GetString("MaterialCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MaterialPlantAdded() As String
            Get
                Return ResourceManager.GetString("MaterialPlantAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MaterialPlantDeleted() As String
            Get
                Return ResourceManager.GetString("MaterialPlantDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MaterialPlantUpdated() As String
            Get
                Return ResourceManager.GetString("MaterialPlantUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MaterialUpdated() As String
            Get
                Return ResourceManager.GetString("MaterialUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodAssignedToWorksheet() As String
            Get
                Return ResourceManager.GetString("MethodAssignedToWorksheet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodAssignmentFrequency() As String
            Get
                Return ResourceManager.GetString("MethodAssignmentFrequency", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodAttributeAdded() As String
            Get
                Return ResourceManager.GetString("MethodAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodCellCreated() As String
            Get
                Return ResourceManager.GetString("MethodCellCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodCellDocumentAddedToList() As String
            Get
                Return ResourceManager.GetString("MethodCellDocumentAddedToList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodCellDocumentListUpdated() As String
            Get
                Return ResourceManager.GetString("MethodCellDocumentListUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodCellDocumentRemovedFromList() As String
            Get
                Return ResourceManager.GetString("MethodCellDocumentRemovedFromList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodCellListUpdated() As String
            Get
                Return ResourceManager.GetString("MethodCellListUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodCellReanalysis() As String
            Get
                Return ResourceManager.GetString("MethodCellReanalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodCellUpdated() As String
            Get
                Return ResourceManager.GetString("MethodCellUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodCreated() As String
            Get
                Return ResourceManager.GetString("MethodCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefAttributeAdded() As String
            Get
                Return ResourceManager.GetString("MethodDefAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("MethodDefAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("MethodDefAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefCellSpreadSheetCellAdded() As String
            Get
                Return ResourceManager.GetString("MethodDefCellSpreadSheetCellAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefCellSpreadSheetCellUpdated() As String
            Get
                Return ResourceManager.GetString("MethodDefCellSpreadSheetCellUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefCompetenceAdded() As String
            Get
                Return ResourceManager.GetString("MethodDefCompetenceAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefCompetenceDeleted() As String
            Get
                Return ResourceManager.GetString("MethodDefCompetenceDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefCompetenceUpdated() As String
            Get
                Return ResourceManager.GetString("MethodDefCompetenceUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefCopied() As String
            Get
                Return ResourceManager.GetString("MethodDefCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefCreated() As String
            Get
                Return ResourceManager.GetString("MethodDefCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefEquipmentTypeAdded() As String
            Get
                Return ResourceManager.GetString("MethodDefEquipmentTypeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefEquipmentTypeDeleted() As String
            Get
                Return ResourceManager.GetString("MethodDefEquipmentTypeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefEquipmentTypeUpdated() As String
            Get
                Return ResourceManager.GetString("MethodDefEquipmentTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefinitionTransferred() As String
            Get
                Return ResourceManager.GetString("MethodDefinitionTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefMeasurementRangeAdded() As String
            Get
                Return ResourceManager.GetString("MethodDefMeasurementRangeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefMeasurementRangeDeleted() As String
            Get
                Return ResourceManager.GetString("MethodDefMeasurementRangeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefMeasurementRangeUpdated() As String
            Get
                Return ResourceManager.GetString("MethodDefMeasurementRangeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefMethodCellAdded() As String
            Get
                Return ResourceManager.GetString("MethodDefMethodCellAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefMethodCellDeleted() As String
            Get
                Return ResourceManager.GetString("MethodDefMethodCellDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefMethodCellListCreated() As String
            Get
                Return ResourceManager.GetString("MethodDefMethodCellListCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefMethodCellUpdated() As String
            Get
                Return ResourceManager.GetString("MethodDefMethodCellUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefTrainingMode() As String
            Get
                Return ResourceManager.GetString("MethodDefTrainingMode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefUpdated() As String
            Get
                Return ResourceManager.GetString("MethodDefUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDefVersionCreated() As String
            Get
                Return ResourceManager.GetString("MethodDefVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodDetailsUpdated() As String
            Get
                Return ResourceManager.GetString("MethodDetailsUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodReanalysis() As String
            Get
                Return ResourceManager.GetString("MethodReanalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodResultUpdated() As String
            Get
                Return ResourceManager.GetString("MethodResultUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodUpdated() As String
            Get
                Return ResourceManager.GetString("MethodUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObjectsRemovedFromRequest() As String
            Get
                Return ResourceManager.GetString("ObjectsRemovedFromRequest", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObjectStatusChangedAutomatically() As String
            Get
                Return ResourceManager.GetString("ObjectStatusChangedAutomatically", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObjectStatusChangedManually() As String
            Get
                Return ResourceManager.GetString("ObjectStatusChangedManually", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObjectStatusChangedManuallySubmittedForApproval() As String
            Get
                Return ResourceManager.GetString("ObjectStatusChangedManuallySubmittedForApproval", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObjectSubmittedAndApprovedByUser() As String
            Get
                Return ResourceManager.GetString("ObjectSubmittedAndApprovedByUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObjectWasApprovedByUser() As String
            Get
                Return ResourceManager.GetString("ObjectWasApprovedByUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterAttributeAdded() As String
            Get
                Return ResourceManager.GetString("ParameterAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterCreated() As String
            Get
                Return ResourceManager.GetString("ParameterCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefinitionAttributeAdded() As String
            Get
                Return ResourceManager.GetString("ParameterDefinitionAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefinitionAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("ParameterDefinitionAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefinitionAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterDefinitionAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefinitionCopied() As String
            Get
                Return ResourceManager.GetString("ParameterDefinitionCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefinitionCreated() As String
            Get
                Return ResourceManager.GetString("ParameterDefinitionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefinitionTransferred() As String
            Get
                Return ResourceManager.GetString("ParameterDefinitionTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefinitionUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterDefinitionUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefMethodDefAdded() As String
            Get
                Return ResourceManager.GetString("ParameterDefMethodDefAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefMethodDefAttributeAdded() As String
            Get
                Return ResourceManager.GetString("ParameterDefMethodDefAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefMethodDefAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("ParameterDefMethodDefAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefMethodDefAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterDefMethodDefAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefMethodDefDeleted() As String
            Get
                Return ResourceManager.GetString("ParameterDefMethodDefDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefMethodDefUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterDefMethodDefUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDefVersionCreated() As String
            Get
                Return ResourceManager.GetString("ParameterDefVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDocumentAdded() As String
            Get
                Return ResourceManager.GetString("ParameterDocumentAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterDocumentRemoved() As String
            Get
                Return ResourceManager.GetString("ParameterDocumentRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterGroupAttributeAdded() As String
            Get
                Return ResourceManager.GetString("ParameterGroupAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterGroupCreated() As String
            Get
                Return ResourceManager.GetString("ParameterGroupCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterGroupReanalysis() As String
            Get
                Return ResourceManager.GetString("ParameterGroupReanalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterGroupUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterGroupUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("ParameterProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("ParameterProfileAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileCopied() As String
            Get
                Return ResourceManager.GetString("ParameterProfileCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileCreated() As String
            Get
                Return ResourceManager.GetString("ParameterProfileCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileParameterDefAdded() As String
            Get
                Return ResourceManager.GetString("ParameterProfileParameterDefAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileParameterDefAttributeAdded() As String
            Get
                Return ResourceManager.GetString("ParameterProfileParameterDefAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileParameterDefAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("ParameterProfileParameterDefAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileParameterDefAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterProfileParameterDefAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileParameterDefRemoved() As String
            Get
                Return ResourceManager.GetString("ParameterProfileParameterDefRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileParameterDefUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterProfileParameterDefUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileSpecAAdded() As String
            Get
                Return ResourceManager.GetString("ParameterProfileSpecAAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileSpecARemove() As String
            Get
                Return ResourceManager.GetString("ParameterProfileSpecARemove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileSpecAUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterProfileSpecAUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileSpecBAdded() As String
            Get
                Return ResourceManager.GetString("ParameterProfileSpecBAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileSpecBRemove() As String
            Get
                Return ResourceManager.GetString("ParameterProfileSpecBRemove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileSpecBUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterProfileSpecBUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileSpecCAdded() As String
            Get
                Return ResourceManager.GetString("ParameterProfileSpecCAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileSpecCRemove() As String
            Get
                Return ResourceManager.GetString("ParameterProfileSpecCRemove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileSpecCUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterProfileSpecCUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileTransferred() As String
            Get
                Return ResourceManager.GetString("ParameterProfileTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterProfileVersionCreated() As String
            Get
                Return ResourceManager.GetString("ParameterProfileVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterReanalysis() As String
            Get
                Return ResourceManager.GetString("ParameterReanalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecACopied() As String
            Get
                Return ResourceManager.GetString("ParameterSpecACopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecACreated() As String
            Get
                Return ResourceManager.GetString("ParameterSpecACreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecAUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterSpecAUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecBCopied() As String
            Get
                Return ResourceManager.GetString("ParameterSpecBCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecBCreated() As String
            Get
                Return ResourceManager.GetString("ParameterSpecBCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecBUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterSpecBUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecCCopied() As String
            Get
                Return ResourceManager.GetString("ParameterSpecCCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecCCreated() As String
            Get
                Return ResourceManager.GetString("ParameterSpecCCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecCreated() As String
            Get
                Return ResourceManager.GetString("ParameterSpecCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecCUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterSpecCUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecSetCellAdded() As String
            Get
                Return ResourceManager.GetString("ParameterSpecSetCellAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecSetCellRemoved() As String
            Get
                Return ResourceManager.GetString("ParameterSpecSetCellRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecSetCellUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterSpecSetCellUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecSetRowRemoved() As String
            Get
                Return ResourceManager.GetString("ParameterSpecSetRowRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterSpecUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterSpecUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParameterUpdated() As String
            Get
                Return ResourceManager.GetString("ParameterUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlantAssigned() As String
            Get
                Return ResourceManager.GetString("PlantAssigned", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlantRemoved() As String
            Get
                Return ResourceManager.GetString("PlantRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateAttributeAdded() As String
            Get
                Return ResourceManager.GetString("PlateAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("PlateAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("PlateAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateCreated() As String
            Get
                Return ResourceManager.GetString("PlateCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateInfoCardCreated() As String
            Get
                Return ResourceManager.GetString("PlateInfoCardCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateInfoCardUpdated() As String
            Get
                Return ResourceManager.GetString("PlateInfoCardUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateInfoFieldCreated() As String
            Get
                Return ResourceManager.GetString("PlateInfoFieldCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateInfoFieldUpdated() As String
            Get
                Return ResourceManager.GetString("PlateInfoFieldUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateInfoFieldUpdatedSimple() As String
            Get
                Return ResourceManager.GetString("PlateInfoFieldUpdatedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateRequestAssigned() As String
            Get
                Return ResourceManager.GetString("PlateRequestAssigned", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateSampleAssigned() As String
            Get
                Return ResourceManager.GetString("PlateSampleAssigned", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateSampleRemoved() As String
            Get
                Return ResourceManager.GetString("PlateSampleRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeAttributeAdded() As String
            Get
                Return ResourceManager.GetString("PlateTypeAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("PlateTypeAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("PlateTypeAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeCopied() As String
            Get
                Return ResourceManager.GetString("PlateTypeCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeCreated() As String
            Get
                Return ResourceManager.GetString("PlateTypeCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeInfoProfileAdded() As String
            Get
                Return ResourceManager.GetString("PlateTypeInfoProfileAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeInfoProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("PlateTypeInfoProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeInfoProfileAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("PlateTypeInfoProfileAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeInfoProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("PlateTypeInfoProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeInfoProfileDeleted() As String
            Get
                Return ResourceManager.GetString("PlateTypeInfoProfileDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeInfoProfileUpdated() As String
            Get
                Return ResourceManager.GetString("PlateTypeInfoProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeMtCellAdded() As String
            Get
                Return ResourceManager.GetString("PlateTypeMtCellAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeMtCellRemoved() As String
            Get
                Return ResourceManager.GetString("PlateTypeMtCellRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeUpdated() As String
            Get
                Return ResourceManager.GetString("PlateTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeVersionCreated() As String
            Get
                Return ResourceManager.GetString("PlateTypeVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeWellAdded() As String
            Get
                Return ResourceManager.GetString("PlateTypeWellAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeWellRemoved() As String
            Get
                Return ResourceManager.GetString("PlateTypeWellRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateTypeWellUpdated() As String
            Get
                Return ResourceManager.GetString("PlateTypeWellUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateUpdated() As String
            Get
                Return ResourceManager.GetString("PlateUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PriceAttributeAdded() As String
            Get
                Return ResourceManager.GetString("PriceAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PriceAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("PriceAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PriceAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("PriceAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PriceCreated() As String
            Get
                Return ResourceManager.GetString("PriceCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PriceDetailCreated() As String
            Get
                Return ResourceManager.GetString("PriceDetailCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PriceDetailRemoved() As String
            Get
                Return ResourceManager.GetString("PriceDetailRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PriceDetailUpdated() As String
            Get
                Return ResourceManager.GetString("PriceDetailUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PriceUpdated() As String
            Get
                Return ResourceManager.GetString("PriceUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Reason() As String
            Get
                Return ResourceManager.GetString("Reason", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegulationCopied() As String
            Get
                Return ResourceManager.GetString("RegulationCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegulationCreated() As String
            Get
                Return ResourceManager.GetString("RegulationCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegulationTransferred() As String
            Get
                Return ResourceManager.GetString("RegulationTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegulationUpdated() As String
            Get
                Return ResourceManager.GetString("RegulationUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestAssignedToRequest() As String
            Get
                Return ResourceManager.GetString("RequestAssignedToRequest", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestAttributeAdded() As String
            Get
                Return ResourceManager.GetString("RequestAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("RequestAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("RequestAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestChildCreated() As String
            Get
                Return ResourceManager.GetString("RequestChildCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestClassCreated() As String
            Get
                Return ResourceManager.GetString("RequestClassCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestClassDeleted() As String
            Get
                Return ResourceManager.GetString("RequestClassDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestClassUpdated() As String
            Get
                Return ResourceManager.GetString("RequestClassUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestCopied() As String
            Get
                Return ResourceManager.GetString("RequestCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestCreated() As String
            Get
                Return ResourceManager.GetString("RequestCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestInfoCardCreated() As String
            Get
                Return ResourceManager.GetString("RequestInfoCardCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestInfoCardUpdated() As String
            Get
                Return ResourceManager.GetString("RequestInfoCardUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestInfoFieldCreated() As String
            Get
                Return ResourceManager.GetString("RequestInfoFieldCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestInfoFieldUpdated() As String
            Get
                Return ResourceManager.GetString("RequestInfoFieldUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestInfoFieldUpdatedSimple() As String
            Get
                Return ResourceManager.GetString("RequestInfoFieldUpdatedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestParameterGroupCreated() As String
            Get
                Return ResourceManager.GetString("RequestParameterGroupCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestPlanned() As String
            Get
                Return ResourceManager.GetString("RequestPlanned", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestSampleCreated() As String
            Get
                Return ResourceManager.GetString("RequestSampleCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeAttributeAdded() As String
            Get
                Return ResourceManager.GetString("RequestTypeAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("RequestTypeAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("RequestTypeAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeChildAdded() As String
            Get
                Return ResourceManager.GetString("RequestTypeChildAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeChildAttributeAdded() As String
            Get
                Return ResourceManager.GetString("RequestTypeChildAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeChildAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("RequestTypeChildAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeChildAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("RequestTypeChildAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeChildRemoved() As String
            Get
                Return ResourceManager.GetString("RequestTypeChildRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeChildUpdated() As String
            Get
                Return ResourceManager.GetString("RequestTypeChildUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeCopied() As String
            Get
                Return ResourceManager.GetString("RequestTypeCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeCreated() As String
            Get
                Return ResourceManager.GetString("RequestTypeCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeInfoProfileAdded() As String
            Get
                Return ResourceManager.GetString("RequestTypeInfoProfileAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeInfoProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("RequestTypeInfoProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeInfoProfileAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("RequestTypeInfoProfileAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeInfoProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("RequestTypeInfoProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeInfoProfileDeleted() As String
            Get
                Return ResourceManager.GetString("RequestTypeInfoProfileDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeInfoProfileUpdated() As String
            Get
                Return ResourceManager.GetString("RequestTypeInfoProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeSampleTypeAdded() As String
            Get
                Return ResourceManager.GetString("RequestTypeSampleTypeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeSampleTypeAttributeAdded() As String
            Get
                Return ResourceManager.GetString("RequestTypeSampleTypeAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeSampleTypeAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("RequestTypeSampleTypeAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeSampleTypeAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("RequestTypeSampleTypeAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeSampleTypeRemoved() As String
            Get
                Return ResourceManager.GetString("RequestTypeSampleTypeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeSampleTypeUpdated() As String
            Get
                Return ResourceManager.GetString("RequestTypeSampleTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeTransferred() As String
            Get
                Return ResourceManager.GetString("RequestTypeTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeUpdated() As String
            Get
                Return ResourceManager.GetString("RequestTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestTypeVersionCreated() As String
            Get
                Return ResourceManager.GetString("RequestTypeVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestUpdated() As String
            Get
                Return ResourceManager.GetString("RequestUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RqLoAdded() As String
            Get
                Return ResourceManager.GetString("RqLoAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleAssignedToRequest() As String
            Get
                Return ResourceManager.GetString("SampleAssignedToRequest", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleAssignedToSample() As String
            Get
                Return ResourceManager.GetString("SampleAssignedToSample", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleAttributeAdded() As String
            Get
                Return ResourceManager.GetString("SampleAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("SampleAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("SampleAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleCopied() As String
            Get
                Return ResourceManager.GetString("SampleCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleCreated() As String
            Get
                Return ResourceManager.GetString("SampleCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleInfoCardCreated() As String
            Get
                Return ResourceManager.GetString("SampleInfoCardCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleInfoCardUpdated() As String
            Get
                Return ResourceManager.GetString("SampleInfoCardUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleInfoFieldCreated() As String
            Get
                Return ResourceManager.GetString("SampleInfoFieldCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleInfoFieldUpdated() As String
            Get
                Return ResourceManager.GetString("SampleInfoFieldUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleInfoFieldUpdatedSimple() As String
            Get
                Return ResourceManager.GetString("SampleInfoFieldUpdatedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleInitAndCreateDetails() As String
            Get
                Return ResourceManager.GetString("SampleInitAndCreateDetails", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SamplePlanned() As String
            Get
                Return ResourceManager.GetString("SamplePlanned", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleRemovedFromSample() As String
            Get
                Return ResourceManager.GetString("SampleRemovedFromSample", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeAdded() As String
            Get
                Return ResourceManager.GetString("SampleTypeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeAttributeAdded() As String
            Get
                Return ResourceManager.GetString("SampleTypeAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("SampleTypeAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("SampleTypeAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeChildAdded() As String
            Get
                Return ResourceManager.GetString("SampleTypeChildAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeChildRemoved() As String
            Get
                Return ResourceManager.GetString("SampleTypeChildRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeChildUpdated() As String
            Get
                Return ResourceManager.GetString("SampleTypeChildUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeCopied() As String
            Get
                Return ResourceManager.GetString("SampleTypeCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeCreated() As String
            Get
                Return ResourceManager.GetString("SampleTypeCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeInfoProfileAdded() As String
            Get
                Return ResourceManager.GetString("SampleTypeInfoProfileAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeInfoProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("SampleTypeInfoProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeInfoProfileAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("SampleTypeInfoProfileAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeInfoProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("SampleTypeInfoProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeInfoProfileDeleted() As String
            Get
                Return ResourceManager.GetString("SampleTypeInfoProfileDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeInfoProfileUpdated() As String
            Get
                Return ResourceManager.GetString("SampleTypeInfoProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeParameterProfileAdded() As String
            Get
                Return ResourceManager.GetString("SampleTypeParameterProfileAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeParameterProfileAddedContext() As String
            Get
                Return ResourceManager.GetString("SampleTypeParameterProfileAddedContext", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeParameterProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("SampleTypeParameterProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeParameterProfileAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("SampleTypeParameterProfileAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeParameterProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("SampleTypeParameterProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeParameterProfileDeleted() As String
            Get
                Return ResourceManager.GetString("SampleTypeParameterProfileDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeParameterProfileDeletedContext() As String
            Get
                Return ResourceManager.GetString("SampleTypeParameterProfileDeletedContext", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeParameterProfileUpdated() As String
            Get
                Return ResourceManager.GetString("SampleTypeParameterProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeParameterProfileUpdatedContext() As String
            Get
                Return ResourceManager.GetString("SampleTypeParameterProfileUpdatedContext", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeTransferred() As String
            Get
                Return ResourceManager.GetString("SampleTypeTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeUpdated() As String
            Get
                Return ResourceManager.GetString("SampleTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleTypeVersionCreated() As String
            Get
                Return ResourceManager.GetString("SampleTypeVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SampleUpdated() As String
            Get
                Return ResourceManager.GetString("SampleUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerAttributeAdded() As String
            Get
                Return ResourceManager.GetString("SchedulerAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("SchedulerAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("SchedulerAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerCreated() As String
            Get
                Return ResourceManager.GetString("SchedulerCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerEventInfoCardCreated() As String
            Get
                Return ResourceManager.GetString("SchedulerEventInfoCardCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerEventInfoFieldCreated() As String
            Get
                Return ResourceManager.GetString("SchedulerEventInfoFieldCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerEventInfoFieldUpdated() As String
            Get
                Return ResourceManager.GetString("SchedulerEventInfoFieldUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerEventInfoFieldUpdatedSimple() As String
            Get
                Return ResourceManager.GetString("SchedulerEventInfoFieldUpdatedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerEventUpdated() As String
            Get
                Return ResourceManager.GetString("SchedulerEventUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateAttributeAdded() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateCopied() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateCreated() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateEventTemplateAdded() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateEventTemplateAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateEventTemplateDeleted() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateEventTemplateDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateEventTemplateUpdated() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateEventTemplateUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateUpdated() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerTemplateVersionCreated() As String
            Get
                Return ResourceManager.GetString("SchedulerTemplateVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SchedulerUpdated() As String
            Get
                Return ResourceManager.GetString("SchedulerUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ScLoAdded() As String
            Get
                Return ResourceManager.GetString("ScLoAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentAllergenAdded() As String
            Get
                Return ResourceManager.GetString("SpecComponentAllergenAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentAllergenDeleted() As String
            Get
                Return ResourceManager.GetString("SpecComponentAllergenDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentAttributeAdded() As String
            Get
                Return ResourceManager.GetString("SpecComponentAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("SpecComponentAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("SpecComponentAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentCopied() As String
            Get
                Return ResourceManager.GetString("SpecComponentCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentCreated() As String
            Get
                Return ResourceManager.GetString("SpecComponentCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentSynonymAdded() As String
            Get
                Return ResourceManager.GetString("SpecComponentSynonymAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentSynonymDeleted() As String
            Get
                Return ResourceManager.GetString("SpecComponentSynonymDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentUpdated() As String
            Get
                Return ResourceManager.GetString("SpecComponentUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecComponentVersionCreated() As String
            Get
                Return ResourceManager.GetString("SpecComponentVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationApprovalRemoved() As String
            Get
                Return ResourceManager.GetString("SpecificationApprovalRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationApprovalUpdated() As String
            Get
                Return ResourceManager.GetString("SpecificationApprovalUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationApprovalUserAdded() As String
            Get
                Return ResourceManager.GetString("SpecificationApprovalUserAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationApprovalUserProfileAdded() As String
            Get
                Return ResourceManager.GetString("SpecificationApprovalUserProfileAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationAssignedToRequest() As String
            Get
                Return ResourceManager.GetString("SpecificationAssignedToRequest", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationAssignedToSpecification() As String
            Get
                Return ResourceManager.GetString("SpecificationAssignedToSpecification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationAttributeAdded() As String
            Get
                Return ResourceManager.GetString("SpecificationAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("SpecificationAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("SpecificationAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationCreated() As String
            Get
                Return ResourceManager.GetString("SpecificationCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationDescriptionUpdatedNonELRIVELMaterial() As String
            Get
                Return ResourceManager.GetString("SpecificationDescriptionUpdatedNonELRIVELMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationFrameChanged() As String
            Get
                Return ResourceManager.GetString("SpecificationFrameChanged", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationInfoCardCreated() As String
            Get
                Return ResourceManager.GetString("SpecificationInfoCardCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationInfoFieldCreated() As String
            Get
                Return ResourceManager.GetString("SpecificationInfoFieldCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationInfoFieldUpdated() As String
            Get
                Return ResourceManager.GetString("SpecificationInfoFieldUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationInfoFieldUpdatedSimple() As String
            Get
                Return ResourceManager.GetString("SpecificationInfoFieldUpdatedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationRejected() As String
            Get
                Return ResourceManager.GetString("SpecificationRejected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationRemovedFromSpecification() As String
            Get
                Return ResourceManager.GetString("SpecificationRemovedFromSpecification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationStatusChangedAutomatically() As String
            Get
                Return ResourceManager.GetString("SpecificationStatusChangedAutomatically", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationTypeCreated() As String
            Get
                Return ResourceManager.GetString("SpecificationTypeCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationTypeUpdated() As String
            Get
                Return ResourceManager.GetString("SpecificationTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationTypeUserApprovalAdded() As String
            Get
                Return ResourceManager.GetString("SpecificationTypeUserApprovalAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationTypeUserApprovalRemoved() As String
            Get
                Return ResourceManager.GetString("SpecificationTypeUserApprovalRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationTypeUserProfileApprovalAdded() As String
            Get
                Return ResourceManager.GetString("SpecificationTypeUserProfileApprovalAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationTypeUserProfileApprovalRemoved() As String
            Get
                Return ResourceManager.GetString("SpecificationTypeUserProfileApprovalRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificationUpdated() As String
            Get
                Return ResourceManager.GetString("SpecificationUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecPEDMaintainer() As String
            Get
                Return ResourceManager.GetString("SpecPEDMaintainer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecSetsInitializedWithContextSpec() As String
            Get
                Return ResourceManager.GetString("SpecSetsInitializedWithContextSpec", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecSetsInitializedWithNoContextSpec() As String
            Get
                Return ResourceManager.GetString("SpecSetsInitializedWithNoContextSpec", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpreadSheetCellAdded() As String
            Get
                Return ResourceManager.GetString("SpreadSheetCellAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpreadSheetCellUpdated() As String
            Get
                Return ResourceManager.GetString("SpreadSheetCellUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StatusCreated() As String
            Get
                Return ResourceManager.GetString("StatusCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StatusUpdated() As String
            Get
                Return ResourceManager.GetString("StatusUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SynonymCopied() As String
            Get
                Return ResourceManager.GetString("SynonymCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SynonymCreated() As String
            Get
                Return ResourceManager.GetString("SynonymCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SynonymRegulationAdd() As String
            Get
                Return ResourceManager.GetString("SynonymRegulationAdd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SynonymRegulationRemove() As String
            Get
                Return ResourceManager.GetString("SynonymRegulationRemove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SynonymTransferred() As String
            Get
                Return ResourceManager.GetString("SynonymTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SynonymUpdated() As String
            Get
                Return ResourceManager.GetString("SynonymUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskDefinitionCreated() As String
            Get
                Return ResourceManager.GetString("TaskDefinitionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskDefinitionTransferred() As String
            Get
                Return ResourceManager.GetString("TaskDefinitionTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskDefinitionUpdated() As String
            Get
                Return ResourceManager.GetString("TaskDefinitionUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskDefVersionCreated() As String
            Get
                Return ResourceManager.GetString("TaskDefVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskKeyCreated() As String
            Get
                Return ResourceManager.GetString("TaskKeyCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskKeyRemoved() As String
            Get
                Return ResourceManager.GetString("TaskKeyRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskKeyUpdated() As String
            Get
                Return ResourceManager.GetString("TaskKeyUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskPreferenceAdded() As String
            Get
                Return ResourceManager.GetString("TaskPreferenceAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskPreferenceRemoved() As String
            Get
                Return ResourceManager.GetString("TaskPreferenceRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskPreferenceUpdated() As String
            Get
                Return ResourceManager.GetString("TaskPreferenceUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskReportAdded() As String
            Get
                Return ResourceManager.GetString("TaskReportAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TaskReportRemoved() As String
            Get
                Return ResourceManager.GetString("TaskReportRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TrainingAdded() As String
            Get
                Return ResourceManager.GetString("TrainingAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TrainingRemoved() As String
            Get
                Return ResourceManager.GetString("TrainingRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TrainingUpdated() As String
            Get
                Return ResourceManager.GetString("TrainingUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TranslationAdded() As String
            Get
                Return ResourceManager.GetString("TranslationAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TranslationUpdated() As String
            Get
                Return ResourceManager.GetString("TranslationUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnitCreated() As String
            Get
                Return ResourceManager.GetString("UnitCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnitUpdated() As String
            Get
                Return ResourceManager.GetString("UnitUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserAccessRightAdded() As String
            Get
                Return ResourceManager.GetString("UserAccessRightAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserAccessRightModified() As String
            Get
                Return ResourceManager.GetString("UserAccessRightModified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserAccessRightRemoved() As String
            Get
                Return ResourceManager.GetString("UserAccessRightRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserAttributeAdded() As String
            Get
                Return ResourceManager.GetString("UserAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("UserAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("UserAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserCompetenceAdded() As String
            Get
                Return ResourceManager.GetString("UserCompetenceAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserCompetenceDeleted() As String
            Get
                Return ResourceManager.GetString("UserCompetenceDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserCompetenceUpdated() As String
            Get
                Return ResourceManager.GetString("UserCompetenceUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserCreated() As String
            Get
                Return ResourceManager.GetString("UserCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileAccessRightAdded() As String
            Get
                Return ResourceManager.GetString("UserProfileAccessRightAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileAccessRightModified() As String
            Get
                Return ResourceManager.GetString("UserProfileAccessRightModified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileAccessRightRemoved() As String
            Get
                Return ResourceManager.GetString("UserProfileAccessRightRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("UserProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("UserProfileAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("UserProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileCopied() As String
            Get
                Return ResourceManager.GetString("UserProfileCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileCreated() As String
            Get
                Return ResourceManager.GetString("UserProfileCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileDeleteFar() As String
            Get
                Return ResourceManager.GetString("UserProfileDeleteFar", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileGrantFar() As String
            Get
                Return ResourceManager.GetString("UserProfileGrantFar", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileRevokeFar() As String
            Get
                Return ResourceManager.GetString("UserProfileRevokeFar", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileUpdated() As String
            Get
                Return ResourceManager.GetString("UserProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileUserAdded() As String
            Get
                Return ResourceManager.GetString("UserProfileUserAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserProfileUserRemoved() As String
            Get
                Return ResourceManager.GetString("UserProfileUserRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserUpdated() As String
            Get
                Return ResourceManager.GetString("UserUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueListItemAdded() As String
            Get
                Return ResourceManager.GetString("ValueListItemAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueListItemUpdated() As String
            Get
                Return ResourceManager.GetString("ValueListItemUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueListTranslationAdded() As String
            Get
                Return ResourceManager.GetString("ValueListTranslationAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueListTranslationUpdated() As String
            Get
                Return ResourceManager.GetString("ValueListTranslationUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellTypeCopied() As String
            Get
                Return ResourceManager.GetString("WellTypeCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellTypeCreated() As String
            Get
                Return ResourceManager.GetString("WellTypeCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellTypeUpdated() As String
            Get
                Return ResourceManager.GetString("WellTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowAttributeAdded() As String
            Get
                Return ResourceManager.GetString("WorkflowAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("WorkflowAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("WorkflowAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowCreated() As String
            Get
                Return ResourceManager.GetString("WorkflowCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowInfoCardCreated() As String
            Get
                Return ResourceManager.GetString("WorkflowInfoCardCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowInfoFieldCreated() As String
            Get
                Return ResourceManager.GetString("WorkflowInfoFieldCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowInfoFieldDefCreated() As String
            Get
                Return ResourceManager.GetString("WorkflowInfoFieldDefCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowInfoFieldDefUpdated() As String
            Get
                Return ResourceManager.GetString("WorkflowInfoFieldDefUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowInfoFieldUpdated() As String
            Get
                Return ResourceManager.GetString("WorkflowInfoFieldUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowInfoFieldUpdatedSimple() As String
            Get
                Return ResourceManager.GetString("WorkflowInfoFieldUpdatedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowSampleAssigned() As String
            Get
                Return ResourceManager.GetString("WorkflowSampleAssigned", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateAttributeAdded() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateCopied() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateCreated() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateInfoProfileAdded() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateInfoProfileAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateInfoProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateInfoProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateInfoProfileAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateInfoProfileAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateInfoProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateInfoProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateInfoProfileDeleted() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateInfoProfileDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateInfoProfileUpdated() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateInfoProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateTransferred() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateUpdated() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowTemplateVersionCreated() As String
            Get
                Return ResourceManager.GetString("WorkflowTemplateVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkflowUpdated() As String
            Get
                Return ResourceManager.GetString("WorkflowUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetAttributeAdded() As String
            Get
                Return ResourceManager.GetString("WorksheetAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("WorksheetAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("WorksheetAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetCreated() As String
            Get
                Return ResourceManager.GetString("WorksheetCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetInfoCardCreated() As String
            Get
                Return ResourceManager.GetString("WorksheetInfoCardCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetInfoCardUpdated() As String
            Get
                Return ResourceManager.GetString("WorksheetInfoCardUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetInfoFieldCreated() As String
            Get
                Return ResourceManager.GetString("WorksheetInfoFieldCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetInfoFieldUpdated() As String
            Get
                Return ResourceManager.GetString("WorksheetInfoFieldUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetInfoFieldUpdatedSimple() As String
            Get
                Return ResourceManager.GetString("WorksheetInfoFieldUpdatedSimple", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetMethodDeleted() As String
            Get
                Return ResourceManager.GetString("WorksheetMethodDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkSheetRowAdded() As String
            Get
                Return ResourceManager.GetString("WorkSheetRowAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetRowDeleted() As String
            Get
                Return ResourceManager.GetString("WorksheetRowDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetSampleDeleted() As String
            Get
                Return ResourceManager.GetString("WorksheetSampleDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTransferred() As String
            Get
                Return ResourceManager.GetString("WorksheetTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeAttributeAdded() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeCopied() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeCopied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeCreated() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeInfoProfileAdded() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeInfoProfileAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeInfoProfileAttributeAdded() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeInfoProfileAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeInfoProfileAttributeRemoved() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeInfoProfileAttributeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeInfoProfileAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeInfoProfileAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeInfoProfileDeleted() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeInfoProfileDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeInfoProfileUpdated() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeInfoProfileUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkSheetTypeRowAdded() As String
            Get
                Return ResourceManager.GetString("WorkSheetTypeRowAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkSheetTypeRowAddedSample() As String
            Get
                Return ResourceManager.GetString("WorkSheetTypeRowAddedSample", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkSheetTypeRowDeleted() As String
            Get
                Return ResourceManager.GetString("WorkSheetTypeRowDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkSheetTypeRowDeletedSample() As String
            Get
                Return ResourceManager.GetString("WorkSheetTypeRowDeletedSample", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkSheetTypeRowUpdated() As String
            Get
                Return ResourceManager.GetString("WorkSheetTypeRowUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkSheetTypeRowUpdatedSample() As String
            Get
                Return ResourceManager.GetString("WorkSheetTypeRowUpdatedSample", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeTransferred() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeTransferred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeUpdated() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetTypeVersionCreated() As String
            Get
                Return ResourceManager.GetString("WorksheetTypeVersionCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorksheetUpdated() As String
            Get
                Return ResourceManager.GetString("WorksheetUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkspaceAdded() As String
            Get
                Return ResourceManager.GetString("WorkspaceAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkspaceAttributeAdded() As String
            Get
                Return ResourceManager.GetString("WorkspaceAttributeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkspaceAttributeDeleted() As String
            Get
                Return ResourceManager.GetString("WorkspaceAttributeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkspaceAttributeUpdated() As String
            Get
                Return ResourceManager.GetString("WorkspaceAttributeUpdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkspaceItemAdded() As String
            Get
                Return ResourceManager.GetString("WorkspaceItemAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkspaceItemAddedContext() As String
            Get
                Return ResourceManager.GetString("WorkspaceItemAddedContext", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkspaceItemRemoved() As String
            Get
                Return ResourceManager.GetString("WorkspaceItemRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkspaceItemRemovedContext() As String
            Get
                Return ResourceManager.GetString("WorkspaceItemRemovedContext", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorkspaceUpdated() As String
            Get
                Return ResourceManager.GetString("WorkspaceUpdated", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
