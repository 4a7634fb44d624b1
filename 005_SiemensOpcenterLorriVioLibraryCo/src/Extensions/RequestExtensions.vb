' Helpers for request entities: finding a parent request, reading a due date attribute, flattening
' info fields from all info cards, and staging a new attribute row. Methods that touch data take
' the connection as a parameter. AddAttribute only stages its row in the context, so the caller
' must save the context.
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF

Namespace Extensions
Public Module RequestExtensions
    <System.Runtime.CompilerServices.Extension>
    Public Function GetParentRequestId(aRequest As IRequest, aRnDConnection As RnDConnection) As Nullable(Of Decimal)
        ' Returns Nothing when the request is not a child; with several parent rows, First returns
        ' whichever the query yields first. ID must have a value, or .Value throws.
        If aRnDConnection.RndvRqRq.Any(Function(x) x.RQ_CHILD = aRequest.ID.Value) Then
            Return aRnDConnection.RndvRqRq.First(Function(x) x.RQ_CHILD = aRequest.ID.Value).RQ
        Else
            Return Nothing
        End If
    End Function

    Public Function GetDueDate(aRequest As IRequest) As Nullable(Of Date)
        ' Only the first attribute whose short description is "DueDate" is read.
        Dim dateAsText = aRequest.Attributes.FirstOrDefault(Function(x) x.ShortDescription = "DueDate")

        If dateAsText Is Nothing OrElse String.IsNullOrWhiteSpace(dateAsText.Value) Then
            Return Nothing
        Else
            Try
                ' The text must be exactly a four-digit year, two-digit month and two-digit day
                ' with no separators; any other text is caught and gives Nothing.
                Return Date.ParseExact(dateAsText.Value, "yyyyMMdd", Nothing)
            Catch ex As Exception
                Return Nothing
            End Try
        End If
    End Function

    Public Function GetInfoFields(aRequest As IRequest) As List(Of IInfoField)
        Dim result = New List(Of IInfoField)

        ' Missing card or field collections are skipped, so the result is an empty list rather
        ' than an exception.
        If aRequest.InfoCards IsNot Nothing Then
            For Each lInfoCard In aRequest.InfoCards
                If lInfoCard.InfoFields IsNot Nothing Then
                    For Each lInfoField In lInfoCard.InfoFields
                        result.Add(lInfoField)
                    Next
                End If
            Next
        End If

        Return result
    End Function

    Public Sub AddAttribute(aRequest As IRequest, aAttributeDefinition As RndvAu, aValue As String, aDatabaseContext As RnDConnection)
        Dim lRqAus As List(Of RndvRqAu) = aDatabaseContext.RndvRqAu.Where(Function(aRqAu) aRqAu.RQ = aRequest.ID.Value).ToList()
        ' Also counts unsaved rows tracked locally, so repeated calls before a save do not reuse a
        ' sequence number. Duplicates from the first query do not affect the maximum.
        lRqAus.AddRange(aDatabaseContext.RndvRqAu.Local.Where(Function(aRqAu) aRqAu.RQ = aRequest.ID.Value).ToList())

        ' Example: existing AUSEQ values 1 and 3 give 4; a request with no rows gets 1.
        Dim newAuSeq As Decimal = If(lRqAus.Any(), lRqAus.Max(Function(aAu) aAu.AUSEQ) + 1, 1)

        Dim newRndvRqAu As New RndvRqAu() With {
            .RQ = aRequest.ID.Value,
            .AUSEQ = newAuSeq,
            .AU = aAttributeDefinition.AU,
            .AU_VERSION = aAttributeDefinition.VERSION,
            .VALUE = aValue
        }
        aDatabaseContext.RndvRqAu.Add(newRndvRqAu)
    End Sub


End Module
End Namespace
