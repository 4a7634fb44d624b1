' Gives an object a settable ISpreadSheet.
Namespace Model
    Public Interface IHasSpreadSheet
        Property SpreadSheet() As ISpreadSheet
    End Interface
End Namespace
