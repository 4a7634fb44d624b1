' Bundles a set of frame contexts with a specification type and an optional SpLifeCycle value, on
' top of BaseDTO.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Public Class FrameSelectionDTO : Inherits BaseDTO
    Public Property FrameContexts As IEnumerable(Of ContextDTO)
    Public Property SpecificationType As Decimal
    Public Property SpLifeCycle As Nullable(Of Decimal)
End Class
