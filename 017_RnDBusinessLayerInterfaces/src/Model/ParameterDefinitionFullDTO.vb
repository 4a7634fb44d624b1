' Extends the parameter definition header with its method definitions and their link records,
' attributes, access rights, chart types and translation data. Translations and
' LocalizableProperties satisfy the translations interface. EvaluateNestedTypes replaces each
' non-null sequence-typed property with a list built from its contents. AccessRights, Translations
' and LocalizableProperties are already lists, so it leaves them untouched. Nothing here
' initializes the collections, so any of them may be Nothing.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Attributes.Validation
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model
    <HasUpshotModel("Validation.ParameterDefinition")>
    Public Class ParameterDefinitionFullDTO
        Inherits ParameterDefinitionHeaderDTO
        Implements IConfigurationalDTOWithTranslations, IEnumeratorEvaluator

        Public Property ParameterDefinitionMethodDefinitions As IEnumerable(Of ParameterDefinitionMethodDefinitionFullDTO)
        Public Property MethodDefinitions As IEnumerable(Of MethodDefinitionFullDTO)
        Public Property Attributes As IEnumerable(Of AttributeDTO)
        Public Property AccessRights As List(Of AccessRightDTO)
        Public Property ParameterDefinitionChartTypes As IEnumerable(Of ParameterDefinitionChartTypeDTO)
        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        ''' <summary>
        ''' The null checks leave a missing collection as Nothing, where calling ToList on it would
        ''' throw.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.ParameterDefinitionMethodDefinitions IsNot Nothing Then
                ' Materializing the sequence here means a LINQ query behind the property runs once
                ' rather than on every later enumeration.
                Me.ParameterDefinitionMethodDefinitions = Me.ParameterDefinitionMethodDefinitions.ToList()
            End If
            If Me.MethodDefinitions IsNot Nothing Then
                Me.MethodDefinitions = Me.MethodDefinitions.ToList()
            End If
            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList
            End If
            If Me.ParameterDefinitionChartTypes IsNot Nothing Then
                Me.ParameterDefinitionChartTypes = Me.ParameterDefinitionChartTypes.ToList
            End If
        End Sub
    End Class
End Namespace
