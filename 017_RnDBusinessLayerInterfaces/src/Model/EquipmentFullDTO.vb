' Extends the equipment header with the data a full equipment view carries: attributes, access
' rights, type links, detailed properties, interventions, constants, child equipment,
' translations, measurement ranges and an assigned document. Collections typed as IEnumerable may
' hold deferred queries; EvaluateNestedTypes turns them into lists so they are evaluated once
' before the object is used further.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model
    Public Class EquipmentFullDTO
        Inherits EquipmentHeaderDTO
        Implements IConfigurationalDTOWithTranslations, IHasAttributes, IHasDocument, IEnumeratorEvaluator

        ''' <summary>
        ''' Backing field for AssignedDocument, which exposes it through IHasDocument.
        ''' </summary>
        Private _SOPDocument As DocumentHeaderDTO

#Region "Properties"
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
        <PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)
        Public Property EquipmentTypes As IEnumerable(Of EquipmentTypeLinkDTO)
        Public Property DetailedProperties As IEnumerable(Of EquipmentProperty)
        Public Property Interventions As IEnumerable(Of InterventionDTO)
        Public Property Constants As IEnumerable(Of EquipmentConstantDTO)
        Public Property Equipments As IEnumerable(Of EquipmentHeaderDTO)
        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
        Public Property MeasurementRanges As IEnumerable(Of MeasurementRangesDTO)
        Public Property AssignedDocument As DocumentHeaderDTO Implements IHasDocument.AssignedDocument
            Get
                Return _SOPDocument
            End Get
            Set(value As DocumentHeaderDTO)
                _SOPDocument = value
            End Set
        End Property
        Public Property LastComment As String
#End Region

        ''' <summary>
        ''' Replaces each non-null IEnumerable collection with a List built from it, running any
        ''' pending query once so later reads see fixed contents and do not re-run it; null
        ''' collections stay null. Translations, LocalizableProperties and AccessRights are already
        ''' lists and are left untouched.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Attributes IsNot Nothing Then
                Attributes = Attributes.ToList()
            End If
            If EquipmentTypes IsNot Nothing Then
                EquipmentTypes = EquipmentTypes.ToList()
            End If
            If DetailedProperties IsNot Nothing Then
                DetailedProperties = DetailedProperties.ToList()
            End If
            If Interventions IsNot Nothing Then
                Interventions = Interventions.ToList()
            End If
            If Constants IsNot Nothing Then
                Constants = Constants.ToList()
            End If
            If Equipments IsNot Nothing Then
                Equipments = Equipments.ToList()
            End If
            If MeasurementRanges IsNot Nothing Then
                MeasurementRanges = MeasurementRanges.ToList()
            End If
        End Sub

    End Class
End Namespace
