' Declares the display and content settings a spreadsheet element can carry: styling, alignment,
' format, formula, link, editor and value. The nullable properties let a setting stay unspecified.
Imports System
Namespace Model
    Public Interface ISpreadSheetAttribute

        Property Background As String
        Property Bold As Boolean?
        Property Color As String
        Property Editor As String
        Property Enable As Boolean?
        Property FontFamily As String
        Property FontSize As Decimal?
        Property Format As String
        Property Formula As String
        Property Italic As Boolean?
        Property Link As String
        Property TextAlign As String
        Property Underline As Boolean?
        Property Value As String
        Property VerticalAlign As String
        Property Wrap As Boolean?

    End Interface
End Namespace
