' Reads and replaces the SOP document linked to one equipment version, with both operations first
' looking up the SOP document type. GetSOPDocument maps the first equipment-document link of that
' type to a header DTO. UpdateSOPDocument deletes every SOP-type link for the version and, when a
' new header is given, adds one link to it.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.BusinessLayer
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security

Namespace Equipment

    Public Class EquipmentSOPDocument
        Inherits DocumentBase

        Implements IEquipmentSOPDocument

        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetSOPDocument(ByVal aEquipmentID As Decimal, ByVal aEquipmentVersion As Decimal) As BusinessLayer.Interfaces.Model.DocumentHeaderDTO Implements BusinessLayer.Interfaces.IEquipmentSOPDocument.GetSOPDocument
            Dim vSOPDocumentType = GetSOPDocumentType()
            ' Links without a loaded RndvDc are skipped, and if several SOP-type links exist only
            ' the first returned is mapped.
            Dim vDocument = GetEquipment(aEquipmentID, aEquipmentVersion).RndvEqDc.Where(Function(x) x.RndvDc IsNot Nothing AndAlso x.RndvDc.DC_TP = vSOPDocumentType.ID.Value).FirstOrDefault()

            If vDocument IsNot Nothing Then
                Dim vDocumentDTO As New BusinessLayer.Interfaces.Model.DocumentHeaderDTO

                Map(vDocument.RndvDc, vDocumentDTO)

                Return vDocumentDTO
            Else
                ' Nothing means the version has no SOP link; an unknown equipment throws in
                ' GetEquipment instead.
                Return Nothing
            End If
        End Function

        Friend Sub UpdateSOPDocument(ByVal aEquipmentId As Decimal,
                                     ByVal aEquipmentVersion As Decimal,
                                     ByVal aNewSOPDocument As BusinessLayer.Interfaces.Model.DocumentHeaderDTO) Implements BusinessLayer.Interfaces.IEquipmentSOPDocument.UpdateSOPDocument
            Dim vSOPDocumentType = GetSOPDocumentType()

            ' All matching SOP-type links are removed, not just one, before any replacement is
            ' added.
            For Each vDocument In Session.Context.RndvEqDc.Where(Function(x) x.EQ = aEquipmentId AndAlso x.VERSION = aEquipmentVersion)
                If vDocument.RndvDc IsNot Nothing AndAlso vDocument.RndvDc.DC_TP = vSOPDocumentType.ID.Value Then
                    Session.Context.RndvEqDc.RemoveFast(Session.Context, vDocument)
                End If
            Next

            ' Passing Nothing only clears the assignment. Otherwise the DTO's ID and Version must
            ' have values, and the link copies DC and VERSION from the fetched document.
            If aNewSOPDocument IsNot Nothing Then
                Dim vNewDocument = GetDocument(aNewSOPDocument.ID.Value, aNewSOPDocument.Version.Value)

                Session.Context.RndvEqDc.AddFast(Session.Context, New RndvEqDc With {
                    .EQ = aEquipmentId,
                    .VERSION = aEquipmentVersion,
                    .DC = vNewDocument.DC,
                    .DC_VERSION = vNewDocument.VERSION,
                    .ASSIGNED_BY = Session.User.UserId,
                    .ASSIGN_DATE = TimeZone.ClientTimeZoneNow,
                    .LAST_COMMENT = aNewSOPDocument.LastComment
                 })
            End If
        End Sub

        ''' <summary>
        ''' An unknown equipment number and version pair raises the translated EquipmentNotFound
        ''' message instead of returning Nothing.
        ''' </summary>
        Private Function GetEquipment(ByVal aEquipmentId As Decimal, ByVal aEquipmentVersion As Decimal) As RndvEq

            Dim vEquipmentResult = Session.Context.RndvEq.FirstOrDefault(Function(x) x.EQ = aEquipmentId AndAlso x.VERSION = aEquipmentVersion)

            If vEquipmentResult Is Nothing Then
                Throw New Exception(GetTranslatedException("EquipmentNotFound"))
            Else
                Return vEquipmentResult
            End If

        End Function

    End Class

End Namespace
