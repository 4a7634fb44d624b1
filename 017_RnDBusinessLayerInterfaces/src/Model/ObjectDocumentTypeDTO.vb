' Links an object name string to a document type, both by ID and as a nested DTO.
Imports RnD.Common.Interfaces

Namespace Model
    Public Class ObjectDocumentTypeDTO
        Inherits BaseDTO

        Public Property [Object] As String
        Public Property DocumentTypeId As Decimal?

        Public Property DocumentType As DocumentTypeDTO

    End Class
End Namespace
