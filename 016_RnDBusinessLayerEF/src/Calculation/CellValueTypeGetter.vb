' Maps a format string to a cell value type. It returns Text when the format starts with C or NLC,
' ignoring case, and Numeric otherwise, including null or blank formats. For example, "c2" gives
' Text, "NLC" gives Text and "N2" gives Numeric.
Imports PostSharp.Patterns.Diagnostics

Namespace Calculation
Public Class CellValueTypeGetter
    Implements ICellValueTypeGetter

    <Log>
    Public Function GetCellValueType(aFormat As String) As CellValueType Implements ICellValueTypeGetter.GetCellValueType
        If String.IsNullOrWhiteSpace(aFormat) Then
            Return CellValueType.Numeric
        End If
        If aFormat.StartsWith("C", StringComparison.InvariantCultureIgnoreCase) Or aFormat.StartsWith("NLC", StringComparison.InvariantCultureIgnoreCase) Then
            Return CellValueType.Text
        End If
        Return CellValueType.Numeric
    End Function
End Class
End Namespace
