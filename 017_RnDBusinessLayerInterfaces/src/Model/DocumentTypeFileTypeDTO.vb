' Link row joining one document type to one file type, carrying both ids and, optionally, the full
' related objects.
Imports RnD.Common.Interfaces

Namespace Model
    Public Class DocumentTypeFileTypeDTO
        Inherits BaseDTO

        Public Property DocumentTypeId As Decimal?
        Public Property DocumentType As DocumentTypeDTO
        Public Property FileTypeId As Decimal?
        Public Property FileType As FileTypeDTO
    End Class
End Namespace
