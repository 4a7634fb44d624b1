' Defines a file type record with an ID, description, optional maximum size, its allowed
' extensions with MIME types, and its links to document types; each extension also points back to
' its owning file type.
Namespace Model
Public Class FileTypeDTO
    Inherits RnD.Common.Interfaces.BaseDTO
    Implements RnD.Common.Interfaces.IHasId

    Public Property ID As Decimal? Implements RnD.Common.Interfaces.IHasId.ID

    Public Property Description As String

    Public Property MaximumFileSize As Decimal?

    Public Property FileTypeExtensions As IEnumerable(Of FileTypeExtensionDTO)

    Public Property DocumentTypeFileType As IEnumerable(Of DocumentTypeFileTypeDTO)

End Class

Public Class FileTypeExtensionDTO
    Inherits RnD.Common.Interfaces.BaseDTO

    Public Property FileTypeId As Decimal?

    Public Property Extension As String

    Public Property MimeType As String

    Public Property FileType As FileTypeDTO

End Class
End Namespace
