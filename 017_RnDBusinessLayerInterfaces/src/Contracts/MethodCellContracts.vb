' Abstract contract class for IMethodCell. Its two members fetch a method cell header by id,
' version and cell value, and list assignable components for a set of equipment type ids. Both
' carry OperationContract, and each throws NotSupportedException instead of doing any work.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel

Namespace Contracts
    Public MustInherit Class MethodCellContracts
        Implements IMethodCell

        <OperationContract()>
        Public Function GetHeader(aMethodCellId As Decimal, aMethodCellVersion As Decimal, aCell As Decimal) As MethodCellHeaderDTO Implements IMethodCell.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        <OperationContract()>
        Public Function GetAssignableComponents(aEquipmentTypes As EquipmentTypeIdsDTO) As List(Of ComponentDTO) Implements IMethodCell.GetAssignableComponents
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")

        End Function

    End Class
End Namespace
