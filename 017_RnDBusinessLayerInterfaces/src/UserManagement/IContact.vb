' Declares contact operations by Decimal id. They load a contact, create a blank contact, list
' headers as a queryable, submit a pair of new and old DTOs that returns a contact, and update a
' single contact DTO.
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace UserManagement
    Public Interface IContact

        Function GetContact(ByVal aContactId As Decimal) As ContactFullDTO
        Function CreateNewContact() As ContactFullDTO
        Function GetFull(ByVal aContactId As Decimal) As ContactFullDTO
        Function GetHeaders() As IQueryable(Of ContactFullDTO)
        Function SubmitContact(ByVal aNewContact As ContactFullDTO, ByVal aOldContact As ContactFullDTO) As ContactFullDTO
        Sub UpdateContact(ByVal lContactFullDTO As ContactFullDTO)

    End Interface
End Namespace
