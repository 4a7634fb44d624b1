' Describes a document type with an IHasId identifier, a description, a code mask and the file
' types linked to it through DocumentTypeFileTypeDTO rows.
Imports RnD.Common.Interfaces

Namespace Model
    Public Class DocumentTypeDTO
        Inherits BaseDTO
        Implements IHasId

        Public Property ID As Decimal? Implements IHasId.ID
        Public Property Description As String
        Public Property CodeMask As String

        Public Property DocumentTypeFileType As IEnumerable(Of DocumentTypeFileTypeDTO)
    End Class
End Namespace
