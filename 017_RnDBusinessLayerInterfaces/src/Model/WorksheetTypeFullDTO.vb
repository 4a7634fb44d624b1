Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model
''' <summary>
''' DTO used for serialization/deserialization over OData/REST regarding WorkSheet Type definition.
''' </summary>
Public Class WorksheetTypeFullDTO
    Inherits WorksheetTypeHeaderDTO
    Implements IConfigurationalDTOWithTranslations, IHasAttributes, IEnumeratorEvaluator

#Region "IHasAttributes Members"

    ''' <summary>
    ''' Implements IHasAttributes alone. Translations and LocalizableProperties below implement the
    ''' IConfigurationalDTOWithTranslations members.
    ''' </summary>
    Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

#End Region

    ''' <summary>
    ''' Collection of Info Profiles used in Work Order Expanded tab definition.
    ''' </summary>
    ''' <remarks>Similar to Project, hieararchicaly organized sections where group of attributes (mind, that also Infocards, Samples, etc. can also have attributes) are grouped for Information Profile)</remarks>
    Public Property InfoProfiles As IEnumerable(Of WorksheetTypeInfoProfileFullDTO)

    ''' <summary>
    ''' Row definitions for Samples in Work Order Instances.
    ''' </summary>
    Public Property Rows As IEnumerable(Of WorksheetTypeRowFullDTO)

    ''' <summary>
    ''' Collection of users and user groups to which certain permission is regulated for Work Order Type instance.
    ''' </summary>
    Public Property AccessRights As List(Of AccessRightDTO)

#Region "IHasTranslations Members"

    ''' <summary>
    ''' Collection of translation records per field and culture.
    ''' </summary>
    ''' <remarks>As WorkOrder Type isn't clearly seen in UI anywhere, one can expect that these will be used e.g. attribute definitions as relevant for WorkOrder</remarks>
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

#End Region

#Region "ILocalizable Members"

    ''' <summary>
    ''' Key and value pairs of strings. Declared on the same interface as Translations, so the two
    ''' travel together.
    ''' </summary>
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

#End Region

    ''' <summary>
    ''' Turns Attributes, InfoProfiles and Rows into concrete lists before sending. Members typed as List
    ''' need no step, and null members stay null. Unlike the worksheet DTO, items inside are not
    ''' evaluated further.
    ''' </summary>
    Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
        If Attributes IsNot Nothing Then
            Attributes = Attributes.ToList()
        End If

        If InfoProfiles IsNot Nothing Then
            InfoProfiles = InfoProfiles.ToList()
        End If

        If Rows IsNot Nothing Then
            Rows = Rows.ToList()
        End If
    End Sub

End Class
End Namespace
