' Declares loading a contact image by contact id, and building a new image DTO from a file name,
' bytes and a type.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace UserManagement
    Public Interface IContactImage
        Function GetImageFull(ByVal aContactId As Decimal) As ContactImageDTO
        Function CreateNewContactImage(ByVal aFileName As String, ByVal aData As Byte(), ByVal aType As String) As ContactImageDTO
    End Interface
End Namespace
