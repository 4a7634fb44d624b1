' Implements every Comment.IComment member with a body that throws NotSupportedException, so the
' class only carries interface contract definitions and no behaviour. MustInherit prevents direct
' creation, and no member keeps state or calls another. Several interface members are overloaded:
' headers and full comments come either as a query over an object type or as a single record by
' group string and sequence number, history headers from a DTO or its JSON text, and creation from
' a key or from a complete DTO.
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums

Namespace Contracts
    Public MustInherit Class CommentContracts
        Implements Comment.IComment


        ''' <summary>
        ''' The overload taking an ObjectType returns a query of comments; the string-and-sequence
        ''' overload below returns one CommentDTO.
        ''' </summary>
        Public Function GetHeader(commentGroup As Enums.ObjectType) As IQueryable(Of Model.CommentDTO) Implements Comment.IComment.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetHeader(commentGroup As String, sequenceNumber As Decimal) As Model.CommentDTO Implements Comment.IComment.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetFull(commentGroup As Enums.ObjectType) As IQueryable(Of Model.CommentDTO) Implements Comment.IComment.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetFull(commentGroup As String, sequenceNumber As Decimal) As Model.CommentDTO Implements Comment.IComment.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Receives only the new CommentDTO, unlike the update methods of the attribute, document
        ''' and scheduler template contracts, which take a new and an old DTO.
        ''' </summary>
        Public Sub Update(fullRequest As Model.CommentDTO) Implements Comment.IComment.Update
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Takes any DTO with a lifecycle plus comment text and returns a HistoryDTO, unlike
        ''' AddHistoryComment, which returns nothing.
        ''' </summary>
        Public Function Add(aDTO As IDTOWithLifecycle, aComment As String) As Model.HistoryDTO Implements Comment.IComment.Add
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetHeaders(aDTO As Global.RnD.Common.Interfaces.IBaseDTO) As IEnumerable(Of Model.HistoryDTO) Implements Comment.IComment.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' JSON-string counterpart of the IBaseDTO overload above; both return sequences of
        ''' HistoryDTO.
        ''' </summary>
        Public Function GetHeaders(aJsonDto As String) As IEnumerable(Of Model.HistoryDTO) Implements Comment.IComment.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Both arguments are nullable Decimals, so a caller may pass Nothing for either.
        ''' </summary>
        Public Function IsCommentRequiredForReanalysis(ssfrom As Decimal?, lc As Decimal?) As Boolean Implements Comment.IComment.IsCommentRequiredForReanalysis
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' The Function overload returns a CommentDTO from a key, while the Sub overload below
        ''' takes a filled CommentDTO; they differ only in parameters and return.
        ''' </summary>
        Public Function Create(key As String) As Model.CommentDTO Implements Comment.IComment.Create
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub Create(fullRequest As Model.CommentDTO) Implements Comment.IComment.Create
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Sub Delete(key As String) Implements Comment.IComment.Delete
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Sub AddHistoryComment(aData As List(Of String), aComment As String) Implements Comment.IComment.AddHistoryComment
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' aForce defaults to False for calls made through this class type; the list-of-strings
        ''' overload above has no such flag.
        ''' </summary>
        Public Sub AddHistoryComment(aEntity As IEntity, aComment As String, Optional aForce As Boolean = False) Implements Comment.IComment.AddHistoryComment
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub
    End Class
End Namespace
