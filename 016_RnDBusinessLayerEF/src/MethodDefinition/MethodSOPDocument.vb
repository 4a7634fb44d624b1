' Reads and replaces the SOP document link for one method version. GetSOPDocument joins the
' method-document link rows to document rows and keeps those whose document type matches the type
' from GetSOPDocumentType. UpdateSOPDocument removes every link to a document of that type for the
' method version, then adds one link for the new document. Both methods work through the session's
' context and build their queries from the same method ID and version pair.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace MethodDefinition
    ''' <summary>
    ''' Manages use cases about Method SOP Document.
    ''' </summary>
    Public Class MethodSOPDocument
        Inherits DocumentBase
        Implements IMethodSOPDocument

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Retrieves the Method SOP Document
        ''' </summary>
        ''' <param name="aMethodID">The Method ID.</param>
        ''' <param name="aMethodVersion">The Method Version.</param>
        ''' <returns>The SOP document or nothing if not found.</returns>
        Friend Function GetSOPDocument(aMethodID As Decimal, aMethodVersion As Decimal) _
            As DocumentHeaderDTO Implements IMethodSOPDocument.GetSOPDocument

            Dim vSOPDocumentType As DocumentTypeDTO = GetSOPDocumentType()

            ' The join matches on both document ID and document version, so a link only counts for
            ' the exact document version it names. If several SOP-type links exist, FirstOrDefault
            ' takes one of them with no ordering applied.
            Dim vSOPDocument As RndvDc = (From lMtDc In Session.Context.RndvMtDc
                                          Where lMtDc.MT = aMethodID AndAlso lMtDc.VERSION = aMethodVersion
                                          Join lDc In Session.Context.RndvDc
                                              On lMtDc.DC Equals lDc.DC And lMtDc.DC_VERSION Equals lDc.VERSION
                                          Where lDc.DC_TP = vSOPDocumentType.ID.Value
                                          Select lDc).FirstOrDefault

            ' Nothing is returned when the method version has no link to a document of the SOP
            ' type.
            If vSOPDocument IsNot Nothing Then
                Dim lDocument As New DocumentHeaderDTO
                CustomMapper.Map(vSOPDocument, lDocument)
                Return lDocument
            Else
                Return Nothing
            End If
        End Function

        Friend Sub UpdateSOPDocument(ByVal aMethodId As Decimal, ByVal aMethodVersion As Decimal, ByVal aNewSOPDocument As DocumentHeaderDTO) Implements IMethodSOPDocument.UpdateSOPDocument
            Dim SOPDocumentType As DocumentTypeDTO = GetSOPDocumentType()

            For Each lMtDc As RndvMtDc In (From x In Session.Context.RndvMtDc
                                           Where x.MT = aMethodId AndAlso x.VERSION = aMethodVersion
                                           Select x)

                ' Links whose document is not loaded, or whose document has another type, are
                ' kept. Only SOP-type links are removed.
                If lMtDc.RndvDc IsNot Nothing AndAlso lMtDc.RndvDc.DC_TP = SOPDocumentType.ID.Value Then
                    ' Delete Old SOP Document Reference
                    Session.Context.RndvMtDc.RemoveFast(Session.Context, lMtDc)
                End If
            Next

            ' Passing Nothing only clears the existing SOP links and adds no new one.
            If aNewSOPDocument IsNot Nothing Then
                ' Add new SOP Document Reference
                Dim SOPDocument As RndvDc = GetDocument(aNewSOPDocument.ID.Value, aNewSOPDocument.Version.Value)
                ' DC and DC_VERSION are taken from the document GetDocument returns rather than
                ' from the DTO. The link is stamped with the session user and the client time-zone
                ' time.
                Session.Context.RndvMtDc.AddFast(Session.Context, New RndvMtDc With {
                    .MT = aMethodId,
                    .VERSION = aMethodVersion,
                    .DC = SOPDocument.DC,
                    .DC_VERSION = SOPDocument.VERSION,
                    .ASSIGN_BY = Session.User.UserId,
                    .ASSIGN_DATE = TimeZone.ClientTimeZoneNow(),
                    .LAST_COMMENT = aNewSOPDocument.LastComment
                })
            End If
        End Sub

        Private Function GetMethod(ByVal aMethodId As Decimal, ByVal aMethodVersion As Decimal) As RndvMt
            Dim lMethod As RndvMt = Session.Context.RndvMt.FirstOrDefault(Function(x) x.MT = aMethodId AndAlso x.VERSION = aMethodVersion)

            ' A missing method version raises an exception with the translated "MethodNotExists"
            ' message instead of returning Nothing.
            If lMethod Is Nothing Then
                Throw New Exception(GetTranslatedException("MethodNotExists"))
            Else
                Return lMethod
            End If
        End Function

    End Class
End Namespace
