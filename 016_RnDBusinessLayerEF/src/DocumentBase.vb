' Gives document business objects a TimeZone helper and a Document helper, both tied to the same
' session, and lookups that throw instead of returning Nothing. GetDocument reads a row by id and
' version from the session context. The SOP and competence lookups find a document type through
' the Document helper, using the enum's description.
Imports System.Linq.Expressions
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF


Public MustInherit Class DocumentBase
    Inherits BusinessObject

    Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend ReadOnly Property TimeZone As Timezone.TimeZone
        Get
            ' Created on first use and then reused, so every call on this object shares one
            ' TimeZone bound to Session.
            If mTimeZone Is Nothing Then
                mTimeZone = New Timezone.TimeZone(Session)
            End If

            Return mTimeZone
        End Get
    End Property

    Private mDocument As Document
    Friend ReadOnly Property Document As Document
        Get
            If mDocument Is Nothing Then
                mDocument = New Document(Session)
            End If

            Return mDocument
        End Get
    End Property

    Friend Function GetDocument(ByVal aDocumentId As Decimal, ByVal aDocumentVersion As Decimal) As RndvDc

        Dim lDocument As RndvDc

        ' Both id and version must match; if no row matches, the result is Nothing.
        lDocument = Session.Context.RndvDc.FirstOrDefault(Function(x) x.DC = aDocumentId AndAlso x.VERSION = aDocumentVersion)

        If lDocument Is Nothing Then
            ' The message is the translated text for the DocumentNotFound key.
            Throw New Exception(GetTranslatedException("DocumentNotFound"))
        End If

        Return lDocument
    End Function

    Friend Function GetSOPDocumentType() As DocumentTypeDTO

        Dim lDocType As DocumentTypeDTO

        lDocType = Document.GetDocumentTypeByDescription(DocumentType.SOP.GetDescription)

        ' A missing SOP type raises InconsistencyException, unlike GetDocument's plain Exception.
        If lDocType Is Nothing Then
            Throw New InconsistencyException(String.Format(GetTranslatedException("SOPDocTypeNotFound")))
        End If

        Return lDocType
    End Function

    Friend Function GetCompetenceDocumentType() As DocumentTypeDTO

        Dim lDocType As DocumentTypeDTO

        ' Same lookup as the SOP case, keyed by the Competence description.
        lDocType = Document.GetDocumentTypeByDescription(DocumentType.Competence.GetDescription)

        If lDocType Is Nothing Then
            Throw New InconsistencyException(String.Format(GetTranslatedException("CompetenceDocTypeNotFound")))
        End If

        Return lDocType
    End Function

End Class
