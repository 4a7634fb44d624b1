' Returns the attributes of one workflow info card, found by the workflow id, the card id and the
' card node number.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData

Namespace Workflow
    Public Interface IWorkflowInfoCardAttributes

        Function GetAll(ByVal aParentId As Decimal, ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal) As IEnumerable(Of AttributeDTO)

    End Interface
End Namespace
