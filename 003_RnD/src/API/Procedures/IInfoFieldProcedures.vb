' Declares info field status changes and retrieval of value-list items for an info field within an
' info card, typed by a T constrained to IHasInfoCards.
Imports RnD.Common.Model
Imports RnD.Model
Imports RnD.Model.BaseTypes

Namespace API.Procedures
    Public Interface IInfoFieldProcedures
        Sub ChangeStatus(aInfoField As IInfoField, aStatusId As Decimal)


        Function GetValueList(Of T As IHasInfoCards)(aInfoField As IInfoField, aInfoCard As IInfoCard) As List(Of IValueListItem)
    End Interface
End Namespace
