' Declares comment and history operations. Comments are read as header or full DTOs, either by
' object type or by a group string plus sequence number. They are created from a key or a full
' DTO, updated, and deleted by key. History comments are added to lifecycle DTOs, entities or
' string lists and read back per DTO or per JSON string.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Comment
    Public Interface IComment
        Function GetHeader(commentGroup As ObjectType) As IQueryable(Of CommentDTO)
        Function GetHeader(commentGroup As String, sequenceNumber As Decimal) As CommentDTO

        Function GetFull(commentGroup As ObjectType) As IQueryable(Of CommentDTO)
        Function GetFull(commentGroup As String, sequenceNumber As Decimal) As CommentDTO

        Sub Update(fullRequest As CommentDTO)

        Function Add(aDTO As Model.Interfaces.IDTOWithLifecycle, aComment As String) As HistoryDTO

        Function GetHeaders(aDTO As IBaseDTO) As IEnumerable(Of HistoryDTO)
        Function GetHeaders(aJsonDto As String) As IEnumerable(Of HistoryDTO)

        Function IsCommentRequiredForReanalysis(ssfrom As Decimal?, lc As Decimal?) As Boolean

        Function Create(key As String) As CommentDTO
        Sub Create(fullRequest As CommentDTO)

        Sub Delete(key As String)

        Sub AddHistoryComment(aData As List(Of String), aComment As String)
        Sub AddHistoryComment(aEntity As RnD.Common.IEntity, aComment As String, Optional aForce As Boolean = False)
    End Interface
End Namespace
