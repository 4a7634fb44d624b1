Imports RnD.Common.Enums

Namespace Model.Belmebex

    Public Class ComponentLabelOptions
        Implements IComponentLabelOptions

        ''' <summary>
        ''' Allergens are shown and highlighted, sub-components and group contents are shown, and
        ''' the dot is used by default. The contains statement, bracketed percentages and
        ''' cross-contaminants are off. Language, regulation, percent rule and decimals are unset.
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

        ''' <summary>
        ''' Not set by the constructor, so Languages is Nothing until assigned.
        ''' </summary>
        Public Property Languages As List(Of String)
        Public Property Regulation As String
        Public Property PercentRule As [Decimal]?
        Public Property ShowAllergens As Boolean
        Public Property ShowSubComponents As Boolean
        Public Property ShowGroupContents As Boolean
        Public Property HighlightAllergens As Boolean
        Public Property UseContainsStatement As Boolean
        Public Property ShowPercentageBetweenBrackets As Boolean
        Public Property UseDot As Boolean
        Public Property NumberOfDecimalsInLabel As Double?
        Public Property IncludeCrossContaminants As Boolean
        ''' <summary>
        ''' Not set by the constructor, so it keeps the enum's default value.
        ''' </summary>
        Public Property FunctionFormatType As FunctionFormatType
        Public Property Language As IDataLanguage Implements IComponentLabelOptions.Language
    End Class

End Namespace
