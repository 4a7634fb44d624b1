' Maps a format string to Numeric, Text or Undefined; Numeric is the enum's zero default.
Imports RnD.Common

Namespace Calculation
Public Interface ICellValueTypeGetter
    Function GetCellValueType(ByVal aFormat As String) As CellValueType
End Interface

Public Enum CellValueType
    Numeric
    Text
    ''' <summary>
    ''' Undefined
    ''' </summary>
    Undefined
End Enum
End Namespace
