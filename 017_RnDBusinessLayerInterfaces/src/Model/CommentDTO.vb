Imports RnD.Common.Interfaces

Namespace Model
    ''' <summary>
    ''' Base of SingleCommentDTO and MultipleCommentDTO, which add a public DTO field holding what
    ''' is commented.
    ''' </summary>
    Public Class CommentDTO
        Inherits BaseDTO

        Public Property CommentGroup As String
        ''' <summary>
        ''' Nullable, so a comment may carry no position within its group.
        ''' </summary>
        Public Property Sequence As Decimal?
        Public Property Comment As String

    End Class

    ''' <summary>
    ''' Comment containing a single DTO property
    ''' </summary>
    Public Class SingleCommentDTO
        Inherits CommentDTO

        ''' <summary>
        ''' Object being commented
        ''' </summary>
        Public DTO As Object

    End Class

    ''' <summary>
    ''' Comment containing multiple DTO property
    ''' </summary>
    Public Class MultipleCommentDTO
        Inherits CommentDTO

        ''' <summary>
        ''' Object being commented
        ''' </summary>
        Public DTO As List(Of String)

    End Class
End Namespace
