' Read-only label fragment: text value, display style and type name.
Imports RnD.Common

Namespace Model.Belmebex

  Public Interface ILabelToken

    ReadOnly Property Value As String
    ReadOnly Property Style As TokenStyle
    ReadOnly Property Type As String
  End Interface

End Namespace
