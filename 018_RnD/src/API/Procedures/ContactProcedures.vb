' Exposes contacts to API callers by loading a contact DTO from the business factory and wrapping
' it together with the API reference. Status changes go the other way: the wrapper's internal DTO
' is handed back to the status modifier.
Imports RnD.API.Interfaces.Procedures
Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF
Imports RnD.Utilities


Namespace API.Procedures
    Friend Class ContactProcedures : Inherits Procedure : Implements IContactProcedures
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function GetContact(aContactId As Decimal) As IContact Implements IContactProcedures.GetContact
            ' Each call asks the contact factory for the DTO and builds a new wrapper, so two
            ' calls return distinct wrapper objects.
            Dim lDTO = BusinessObjectFactory.Contact.GetContact(aContactId)
            Return (New Contact(lDTO, API))
        End Function

        Public Sub ChangeStatus(aContact As IContact, aStatusId As Decimal) Implements IContactProcedures.ChangeStatus
            ' DirectCast requires the caller's object to be the concrete Contact wrapper; any
            ' other IContact implementation raises InvalidCastException before the status is
            ' touched.
            Dim lPlant = DirectCast(aContact, Contact)
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lPlant.InternalDTO)
        End Sub
    End Class
End Namespace
