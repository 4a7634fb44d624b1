' Extends the method definition header with its related data: access rights, attributes, method
' cells, equipment type links, translations, localizable properties, measurement ranges,
' competences and an assigned document. The IEnumerable-typed collections may hold deferred
' queries. EvaluateNestedTypes turns four of them into lists.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model
Public Class MethodDefinitionFullDTO
    Inherits MethodDefinitionHeaderDTO
    Implements IConfigurationalDTOWithTranslations, IHasDocument, IEnumeratorEvaluator

    Private _SOPDocument As DocumentHeaderDTO

    Public Property AccessRights As List(Of AccessRightDTO)


    Public Property Attributes As IEnumerable(Of AttributeDTO)

    Public Property MethodCells As IEnumerable(Of MethodDefinitionMethodCellDTO)

    Public Property EquipmentTypes As IEnumerable(Of EquipmentTypeLinkDTO)

    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

    Public Property MeasurementRanges As IEnumerable(Of MeasurementRangesDTO)

    ''' <summary>
    ''' The IHasDocument member reads and writes _SOPDocument, so code that only knows that
    ''' interface sees the same document as this property.
    ''' </summary>
    Public Property AssignedDocument As DocumentHeaderDTO Implements IHasDocument.AssignedDocument
        Get
            Return _SOPDocument
        End Get
        Set(ByVal value As DocumentHeaderDTO)
            _SOPDocument = value
        End Set
    End Property

    Public Property Competences As IEnumerable(Of CompetenceFullDTO)


    ''' <summary>
    ''' Enumerates each non-null sequence once through ToList and stores the list back, so later
    ''' reads see a fixed snapshot instead of re-running a query. Null collections stay null.
    ''' </summary>
    Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
        If Me.Attributes IsNot Nothing Then Me.Attributes = Me.Attributes.ToList
        If Me.MethodCells IsNot Nothing Then Me.MethodCells = Me.MethodCells.ToList
        If Me.EquipmentTypes IsNot Nothing Then Me.EquipmentTypes = Me.EquipmentTypes.ToList
        If Me.MeasurementRanges IsNot Nothing Then Me.MeasurementRanges = Me.MeasurementRanges.ToList
    End Sub
End Class
End Namespace 'RnD.BusinessLayer.Interfaces.Model
