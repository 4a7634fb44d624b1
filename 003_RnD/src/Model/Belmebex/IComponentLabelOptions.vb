' Settings that steer label generation: languages, regulation, percent rule, which allergen and
' sub-component details appear, and number formatting. NumberOfDecimalsInLabel and PercentRule are
' nullable, so Nothing stays distinct from zero.
Namespace Model.Belmebex

  Public Interface IComponentLabelOptions

    Property Languages As List(Of String)
    Property Regulation As String
    Property PercentRule As Decimal?
    Property ShowAllergens As Boolean
    Property ShowSubComponents As Boolean
    Property ShowGroupContents As Boolean
    Property HighlightAllergens As Boolean

    Property UseContainsStatement As Boolean

    Property ShowPercentageBetweenBrackets As Boolean
    Property UseDot As Boolean
    Property NumberOfDecimalsInLabel As Double?

    Property IncludeCrossContaminants As Boolean

    Property FunctionFormatType As Common.Enums.FunctionFormatType

    Property Language As IDataLanguage

  End Interface

End Namespace
