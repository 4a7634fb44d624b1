' Declares info card status changes with an optional comment, and retrieval of the attributes an
' info field has within a given info card.
Imports RnD.Model
Imports RnD.Model.BaseTypes

Namespace API.Procedures
    Public Interface IInfoCardProcedures
        Sub ChangeStatus(aInfoCard As IInfoCard, aStatusId As Decimal, Optional aComment As String = Nothing)

        Function GetInfoProfileInfoFieldAttributes(aInfoField As IInfoField, aInfoCard As IInfoCard) As List(Of IAttribute)
    End Interface
End Namespace
