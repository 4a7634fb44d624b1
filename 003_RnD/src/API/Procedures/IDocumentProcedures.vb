' Declares a document lookup by id and version, and a status change for a document object.
Imports RnD.Model

Namespace API.Procedures
    Public Interface IDocumentProcedures
        Sub ChangeStatus(aDocument As IDocument, aStatusId As Decimal)
        Function GetDocument(aDocumentId As Decimal, aDocumentVersion As Decimal) As IDocument
    End Interface
End Namespace
