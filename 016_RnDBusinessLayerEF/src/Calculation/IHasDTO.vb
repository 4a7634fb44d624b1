' Exposes the BaseDTO behind a calculation cell.
Imports RnD.Common.Interfaces

Namespace Calculation
Public Interface IHasDTO
    Function GetCellDTO() As BaseDTO
End Interface
End Namespace
