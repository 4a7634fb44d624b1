' Holds the settings that decide how a component label is composed. They cover language and
' regulation, an optional percent rule, and which parts to show: allergens, sub-components, group
' contents and percentages. They also cover punctuation, decimal precision and the function
' format. It is a plain mutable settings bag: the constructor supplies defaults and callers change
' single properties afterwards.
Imports RnD.Common.Enums

Namespace Model.Belmebex

    Public Class ComponentLabelOptions
        Implements IComponentLabelOptions

        ''' <summary>
        ''' Allergens, sub-components and group contents are shown, allergens are highlighted and
        ''' UseDot is on. The contains statement, bracketed percentages and cross contaminants are
        ''' off. Language, Regulation, PercentRule and NumberOfDecimalsInLabel start empty.
        ''' Languages and FunctionFormatType are not set here, so they stay Nothing and the enum's
        ''' zero value.
        ''' </summary>
        Public Sub New()
            Me.Language = Nothing
            Me.Regulation = Nothing
            Me.PercentRule = Nothing
            Me.ShowAllergens = True
            Me.ShowSubComponents = True
            Me.ShowGroupContents = True
            Me.HighlightAllergens = True
            Me.UseContainsStatement = False
            Me.ShowPercentageBetweenBrackets = False
            Me.UseDot = True
            Me.NumberOfDecimalsInLabel = Nothing
            Me.IncludeCrossContaminants = False

        End Sub

        Public Property Languages As List(Of String) Implements IComponentLabelOptions.Languages
        Public Property Regulation As String Implements IComponentLabelOptions.Regulation
        Public Property PercentRule As [Decimal]? Implements IComponentLabelOptions.PercentRule
        Public Property ShowAllergens As Boolean Implements IComponentLabelOptions.ShowAllergens
        Public Property ShowSubComponents As Boolean Implements IComponentLabelOptions.ShowSubComponents
        Public Property ShowGroupContents As Boolean Implements IComponentLabelOptions.ShowGroupContents
        Public Property HighlightAllergens As Boolean Implements IComponentLabelOptions.HighlightAllergens
        Public Property UseContainsStatement As Boolean Implements IComponentLabelOptions.UseContainsStatement
        Public Property ShowPercentageBetweenBrackets As Boolean Implements IComponentLabelOptions.ShowPercentageBetweenBrackets
        Public Property UseDot As Boolean Implements IComponentLabelOptions.UseDot
        Public Property NumberOfDecimalsInLabel As Double? Implements IComponentLabelOptions.NumberOfDecimalsInLabel
        Public Property IncludeCrossContaminants As Boolean Implements IComponentLabelOptions.IncludeCrossContaminants
        Public Property FunctionFormatType As FunctionFormatType Implements IComponentLabelOptions.FunctionFormatType
        Public Property Language As IDataLanguage Implements IComponentLabelOptions.Language
    End Class

End Namespace
