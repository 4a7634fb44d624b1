' Contract reading one cell of a method cell version and listing the components assignable to
' given equipment types.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IMethodCell

	Function GetHeader(aMethodCellId As Decimal, aMethodCellVersion As Decimal, aCell As Decimal) As MethodCellHeaderDTO


	Function GetAssignableComponents(aEquipmentTypes As EquipmentTypeIdsDTO) As List(Of ComponentDTO)
   End Interface
