' Copies barcode-scan response DTOs for DeepCopy, either into a new instance or onto a
' caller-supplied target after the HandleCounter and ShouldBreak checks. Both overloads carry the
' transaction id, message, message type and refresh flag.
Option Explicit On 
Option Strict On

Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    Public Shared Function Copy(ByVal source As BarcodeScanInDetailsTabResponseDTO) As BarcodeScanInDetailsTabResponseDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New BarcodeScanInDetailsTabResponseDTO

        newTarget.TransactionId = source.TransactionId
        newTarget.Message = source.Message
        newTarget.MessageType = source.MessageType
        newTarget.Refresh = source.Refresh
        Return newTarget
    End Function


    ''' <summary>
    ''' Returns target itself on success, so the caller's object is updated in place; Nothing comes
    ''' back on a break or a missing argument.
    ''' </summary>
    Public Shared Function Copy(ByVal source As BarcodeScanInDetailsTabResponseDTO, ByVal target As BarcodeScanInDetailsTabResponseDTO, ByVal ParamArray counter() As Integer) As BarcodeScanInDetailsTabResponseDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.TransactionId = source.TransactionId
        target.Message = source.Message
        target.MessageType = source.MessageType
        target.Refresh = source.Refresh

        Return target
    End Function

End Class
