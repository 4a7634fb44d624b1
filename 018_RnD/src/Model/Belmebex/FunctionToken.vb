Imports RnD.Common.Enums

Namespace Model.Belmebex
''' <summary>
''' Classe représentant une portion d'un customLabel qui est une fonction
''' </summary>
Public Class FunctionToken
    Inherits LabelToken
    ''' <summary>
    ''' The base parameterless constructor still runs first, so Value is empty and Style is Normal
    ''' before Type is set.
    ''' </summary>
    Public Sub New()
        Type = "Function"
    End Sub
    Public Sub New(aValue As String, Optional aStyle As TokenStyle = TokenStyle.Default)
        MyBase.New(aValue, aStyle, "Function")

    End Sub
End Class
End Namespace
