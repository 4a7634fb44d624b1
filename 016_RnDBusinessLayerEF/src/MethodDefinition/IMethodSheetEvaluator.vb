' Evaluates a calculated method-sheet cell's values into a FormattedValueDTO and looks up cell
' definitions.
Imports RnD.BusinessLayer.EF.Interfaces

Namespace MethodDefinition
Public Interface IMethodSheetEvaluator

    ''' <summary>
    ''' Takes the calculated cell, its RndvMtCell definition and the changed RndvScMe; each of the
    ''' three values may be Nothing.
    ''' </summary>
    Function EvaluateMeasurementRanges(aCalculatedMethodCell As Global.RnD.Model.EF.RndvScMeCell, aCellType As Global.RnD.Model.EF.RndvMtCell, aChangedMethod As Global.RnD.Model.EF.RndvScMe,
                                       ByVal aNumericValue As Decimal?, ByVal aStringValue As String, ByVal aRawValue As Decimal?) As RnD.Common.Model.FormattedValueDTO

    ''' <summary>
    ''' Method id, version and cell id together pick one definition.
    ''' </summary>
    Function GetMethodCellDefintion(aMethodId As Decimal, aMethodVersion As Decimal, aCellId As Decimal) As Global.RnD.Model.EF.RndvMtCell

End Interface
End Namespace
