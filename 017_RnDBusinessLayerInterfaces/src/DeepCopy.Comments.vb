' Copies the three comment DTO types, CommentDTO, SingleCommentDTO and MultipleCommentDTO. Each
' type has a new-instance overload and a source/target overload that runs the HandleCounter and
' ShouldBreak checks first. All six methods move the same three values: comment group, sequence
' and comment text. The overload is chosen by the compile-time type of the argument, so a value
' typed as one comment DTO is copied as that type.
Option Explicit On 
Option Strict On

Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    Public Shared Function Copy(ByVal source As CommentDTO) As CommentDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New CommentDTO

        newTarget.CommentGroup = source.CommentGroup
        newTarget.Sequence = source.Sequence
        newTarget.Comment = source.Comment

        Return newTarget
    End Function


    ''' <summary>
    ''' A Nothing return means ShouldBreak stopped the copy or an argument was missing; target is
    ''' left unchanged in both cases.
    ''' </summary>
    Public Shared Function Copy(ByVal source As CommentDTO, ByVal target As CommentDTO, ByVal ParamArray counter() As Integer) As CommentDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.CommentGroup = source.CommentGroup
        target.Sequence = source.Sequence
        target.Comment = source.Comment

        Return target
    End Function


    ''' <summary>
    ''' Same body as the CommentDTO overload, but the result is a new SingleCommentDTO.
    ''' </summary>
    Public Shared Function Copy(ByVal source As SingleCommentDTO) As SingleCommentDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New SingleCommentDTO

        newTarget.CommentGroup = source.CommentGroup
        newTarget.Sequence = source.Sequence
        newTarget.Comment = source.Comment

        Return newTarget
    End Function


    Public Shared Function Copy(ByVal source As SingleCommentDTO, ByVal target As SingleCommentDTO, ByVal ParamArray counter() As Integer) As SingleCommentDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.CommentGroup = source.CommentGroup
        target.Sequence = source.Sequence
        target.Comment = source.Comment

        Return target
    End Function


    Public Shared Function Copy(ByVal source As MultipleCommentDTO) As MultipleCommentDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New MultipleCommentDTO

        newTarget.CommentGroup = source.CommentGroup
        newTarget.Sequence = source.Sequence
        newTarget.Comment = source.Comment

        Return newTarget
    End Function


    ''' <summary>
    ''' Returns the target passed in, so the call can be chained or its result ignored.
    ''' </summary>
    Public Shared Function Copy(ByVal source As MultipleCommentDTO, ByVal target As MultipleCommentDTO, ByVal ParamArray counter() As Integer) As MultipleCommentDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.CommentGroup = source.CommentGroup
        target.Sequence = source.Sequence
        target.Comment = source.Comment

        Return target
    End Function

End Class
