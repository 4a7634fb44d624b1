' Maps a text value to a FunctionFormatType by comparing it with the description of each candidate
' member, falling back to None.
Imports RnD.Common.Enums

Namespace Model.Helpers

    Public Class FunctionFormatTypeSelector
        Public Shared Function GetFunctionFormat(aInput As String) As FunctionFormatType
            ' String.Equals here is ordinal and case-sensitive, and members are tried in this
            ' order. Nothing or any unmatched text gives None.
            If String.Equals(EnumExtensions.GetDescription(FunctionFormatType.SimpleEnumerator), aInput) Then
                Return FunctionFormatType.SimpleEnumerator
            ElseIf String.Equals(EnumExtensions.GetDescription(FunctionFormatType.ContentEnumerator), aInput) Then
                Return FunctionFormatType.ContentEnumerator
            ElseIf String.Equals(EnumExtensions.GetDescription(FunctionFormatType.ContentSimpleEnumerator), aInput) Then
                Return FunctionFormatType.ContentSimpleEnumerator
            Else
                Return FunctionFormatType.None
            End If

        End Function

    End Class

End Namespace
