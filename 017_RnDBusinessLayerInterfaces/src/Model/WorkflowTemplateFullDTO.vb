' Extends the workflow template header with its attributes, info profiles, statuses, status
' transitions, access rights and translations. EvaluateNestedTypes turns the Attributes and
' InfoProfiles sequences into lists. After that call, both can be enumerated more than once
' without re-running any deferred query they were built from.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model

    Public Class WorkflowTemplateFullDTO
        Inherits WorkflowTemplateHeaderDTO
        Implements IConfigurationalDTOWithTranslations
        Implements IHasAttributes
        Implements IEnumeratorEvaluator

        Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

        Public Property InfoProfiles As IEnumerable(Of WorkflowTemplateInfoProfileFullDTO)

        Public Property Statuses As IEnumerable(Of LifeCycleStatusDTO)

        Public Property StatusTransitions As List(Of StatusTransitionDTO)

        Public Property AccessRights As List(Of AccessRightDTO)

        Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

        Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        ''' <summary>
        ''' Each collection is converted only when it is not Nothing, so a missing collection stays
        ''' Nothing.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes

            If Me.Attributes IsNot Nothing Then
                ' ToList copies the elements into a new List, which is stored back through the
                ' IEnumerable-typed property.
                Me.Attributes = Me.Attributes.ToList
            End If

            If Me.InfoProfiles IsNot Nothing Then
                Me.InfoProfiles = Me.InfoProfiles.ToList
            End If

        End Sub

    End Class

End Namespace
