' Builds a SpreadSheetDTO from a MethodCellHeaderDTO in a single Load call.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet

Namespace Calculation
Public Interface ISpreadSheetLoader
    Function Load(aMethodCell As MethodCellHeaderDTO) As SpreadSheetDTO
End Interface
End Namespace
