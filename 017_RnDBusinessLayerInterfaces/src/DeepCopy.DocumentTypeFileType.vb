' Copies a link between a document type and a file type, either as a new instance or into an
' existing target.
Partial Public Class DeepCopy 
    Public Shared Function Copy(ByVal source As Model.DocumentTypeFileTypeDTO) As Model.DocumentTypeFileTypeDTO
        If source Is Nothing Then Return Nothing
        ' The id properties are copied as is, while DocumentType and FileType each go through
        ' their own Copy overload.
        Dim result As New Model.DocumentTypeFileTypeDTO With { _
            .DocumentTypeId = source.DocumentTypeId,
            .DocumentType = Copy(source.DocumentType),
            .FileTypeId = source.FileTypeId,
            .FileType = Copy(source.FileType)
        }
        Return result
    End Function

	Public Shared Function Copy(ByVal source As Model.DocumentTypeFileTypeDTO, ByVal target As Model.DocumentTypeFileTypeDTO, ParamArray counter() As Integer) As Model.DocumentTypeFileTypeDTO
		counter = HandleCounter(counter)
		If ShouldBreak(counter) Then Return Nothing

        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.DocumentTypeId = source.DocumentTypeId
        ' Here DocumentType and FileType are assigned directly, so target holds the same values as
        ' source rather than results of Copy.
        target.DocumentType = source.DocumentType
        target.FileTypeId = source.FileTypeId
        target.FileType = source.FileType
        Return target
    End Function

End Class
