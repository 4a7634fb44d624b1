' Looks up a specification BOM item to add by its short description.
Namespace API.Procedures
  Public Interface ISpecificationBomProcedures
    Function GetBomItemToAdd(ByVal aShortDescription As String) As Model.Belmebex.ISpecificationBomItem
  End Interface
End Namespace
