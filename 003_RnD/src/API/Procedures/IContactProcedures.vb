' Declares a contact lookup by user id and a status change for a contact.
Imports RnD.Model

Namespace API.Procedures
    Public Interface IContactProcedures
        Function GetContact(aUserId As Decimal) As IContact
        Sub ChangeStatus(aContact As IContact, aStatusId As Decimal)
    End Interface
End Namespace
