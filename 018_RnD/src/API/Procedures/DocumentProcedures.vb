' Wraps business-layer document operations for the API layer. Status changes go to the status
' modifier along with the document's internal DTO. Documents are fetched through the session cache
' and wrapped in the API-facing Document type.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model

Namespace API.Procedures
    Friend Class DocumentProcedures : Inherits Procedure : Implements IDocumentProcedures

        Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Sub ChangeStatus(aDocument As IDocument, aStatusId As Decimal) Implements IDocumentProcedures.ChangeStatus
            ' DirectCast requires the concrete Document class, so any other IDocument
            ' implementation throws InvalidCastException here.
            Dim lanDocument = DirectCast(aDocument, Document)
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lanDocument.InternalDTO)
        End Sub

        Public Function GetDocument(aDocumentId As Decimal, aDocumentVersion As Decimal) As IDocument Implements IDocumentProcedures.GetDocument
            Return New Document(GetDocumentInternal(aDocumentId, aDocumentVersion), API)
        End Function

        Private Function GetDocumentInternal(aDocumentId As Decimal, aDocumentVersion As Decimal) As DocumentDTO
            Dim lanSession = DirectCast(BusinessObjectFactory.GenericFactorySession, BusinessLayer.EF.IBusinessLayerSession)
            Return lanSession.Cache.GetOrAddDocumentDTO(aDocumentId, aDocumentVersion, BusinessObjectFactory)
        End Function
    End Class
End Namespace
