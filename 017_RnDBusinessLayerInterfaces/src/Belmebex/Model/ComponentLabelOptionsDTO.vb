' Options controlling how a component label is composed; each property is set independently, and
' the booleans start enabled except the contains-statement, bracketed-percentage and
' cross-contaminant switches.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Belmebex.Model
Public Class ComponentLabelOptionsDTO
    Public Property FunctionFormat As FunctionFormatType
    Public Property Language As DataLanguageDTO = Nothing
    Public Property Regulation As String = Nothing
    ''' <summary>
    ''' Nullable, so Nothing means no percent rule was given rather than a rule of zero.
    ''' </summary>
    Public Property PercentRule As Decimal? = Nothing
    Public Property ShowAllergens As Boolean = True
    Public Property ShowSubComponents As Boolean = True
    Public Property ShowGroupContents As Boolean = True
    Public Property HighlightAllergens As Boolean = True
    Public Property UseContainsStatement As Boolean = False
    Public Property ShowPercentageBetweenBrackets As Boolean = False
    Public Property UseDot As Boolean = True
    Public Property NumberOfDecimalsInLabel As Double? = Nothing
    Public Property IncludeCrossContaminants As Boolean = False
End Class
End Namespace
