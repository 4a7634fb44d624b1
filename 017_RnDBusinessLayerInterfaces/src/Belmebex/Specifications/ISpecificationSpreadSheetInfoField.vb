Option Strict On
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.SpreadSheet
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used to manipulate the specification spreadsheets
''' </summary>
Public Interface ISpecificationSpreadSheetInfoField
    Inherits ISpreadSheetField(Of InfoFieldDTO)


    ''' <summary>
    ''' Takes an RndvSpIiSpreadSheet entity rather than the InfoFieldDTO that the inherited contract
    ''' is typed on.
    ''' </summary>
    Sub Remove(aParentLink As RndvSpIiSpreadSheet)

End Interface

End Namespace
