Imports RnD.API.Procedures
Imports RnD.Model
Imports RnD.Model.Belmebex

''' <summary>
''' Unlike GroupFormatterProcedures, it has no base Procedure and no constructor taking a business
''' factory.
''' </summary>
Public Class SpecificationBomProcedures
  Implements ISpecificationBomProcedures


  Public Function GetBomItemToAdd(aMaterialValue As String) As ISpecificationBomItem Implements ISpecificationBomProcedures.GetBomItemToAdd

    ' A null material value throws before anything else runs.
    If aMaterialValue Is Nothing Then Throw New ArgumentNullException("aMaterialValue")

    Dim lBomItem As ISpecificationBomItem = Nothing

    Return lBomItem
  End Function


End Class
