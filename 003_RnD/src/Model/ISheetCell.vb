' One spreadsheet cell as a customization object: its value or formula plus format, editor, link
' and styling such as font, colours, alignment and wrapping. The nullable flags and sizes can be
' left as Nothing to mean no setting.
Imports RnD.Model.Interfaces

Namespace Model
    Public Interface ISheetCell
        Inherits IStandardCustomizationObject

        ''' <summary>
        ''' A cell is placed by spreadsheet, worksheet and row ids above its own ID, all
        ''' non-nullable decimals.
        ''' </summary>
        Property SpreadSheetID As Decimal
        Property WorkSheetID As Decimal
        Property SheetRowID As Decimal
        Property ID As Decimal
        Property Background As String
        Property Bold As Nullable(Of Boolean)
        Property Color As String
        Property Editor As String
        Property Enable As Nullable(Of Boolean)
        Property FontFamily As String
        Property FontSize As Nullable(Of Decimal)
        Property Format As String
        Property Formula As String
        Property Italic As Nullable(Of Boolean)
        Property Link As String
        Property TextAlign As String
        Property Underline As Nullable(Of Boolean)
        Property Value As String
        Property VerticalAlign As String
        Property Wrap As Nullable(Of Boolean)

    End Interface
End Namespace
