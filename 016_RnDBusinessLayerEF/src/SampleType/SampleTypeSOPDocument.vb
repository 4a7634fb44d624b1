' Reads and replaces the SOP document linked to a sample type version. Both methods get the SOP
' document type from the inherited GetSOPDocumentType and compare its ID with the type of
' documents reached through the RndvStDc link rows. GetSOPDocument returns the first linked
' document of that type as a header DTO. UpdateSOPDocument removes every SOP-type link for the
' sample type version, then links the given document, stamped with the current user and client
' time zone time.
Imports RnD.BusinessLayer.Interfaces.Model
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.SampleType
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF.ExtensionMethods

Namespace SampleType

    Public Class SampleTypeSOPDocument
        Inherits DocumentBase
        Implements ISampleTypeSOPDocument

        Friend Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub



        Friend Function GetSOPDocument(ByVal aSampleTypeId As Decimal, ByVal aSampleTypeVersion As Decimal) As DocumentHeaderDTO Implements ISampleTypeSOPDocument.GetSOPDocument
            Dim lSopTypeId As Decimal = GetSOPDocumentType().ID.Value
            ' The join matches both document id and document version, so a link only counts for
            ' the exact version it names. If several SOP links exist, FirstOrDefault returns one
            ' of them with no ordering applied.
            Dim lFoundDc As RnD.Model.EF.RndvDc = (From lStDc In Session.Context.RndvStDc
                                                   Where lStDc.ST = aSampleTypeId AndAlso lStDc.VERSION = aSampleTypeVersion
                                                   Join lDc In Session.Context.RndvDc On lStDc.DC Equals lDc.DC And lStDc.DC_VERSION Equals lDc.VERSION
                                                   Where lDc.DC_TP = lSopTypeId
                                                   Select lDc).FirstOrDefault()

            If lFoundDc IsNot Nothing Then
                Dim lNewDTO As New DocumentHeaderDTO
                CustomMapper.Map(lFoundDc, lNewDTO)
                Return lNewDTO
            End If

            ' Nothing means no linked document has the SOP type.
            Return Nothing
        End Function

        Friend Sub UpdateSOPDocument(ByVal aSampleTypeId As Decimal, ByVal aSampleTypeVersion As Decimal, ByVal aNewSOPDocument As DocumentHeaderDTO) Implements ISampleTypeSOPDocument.UpdateSOPDocument
            '--Clear old Document if any ako ima dokument za uklanjanje
            Dim lDcDTO As DocumentTypeDTO = GetSOPDocumentType()
            ' Old links are removed before the new one is added, so a re-save of the same document
            ' replaces its link instead of duplicating it.
            For Each lStDc In (From x In Session.Context.RndvStDc Where x.ST = aSampleTypeId AndAlso x.VERSION = aSampleTypeVersion)
                ' Links whose document cannot be loaded are skipped and stay in place.
                If lStDc.RndvDc IsNot Nothing Then
                    If lStDc.RndvDc.DC_TP = lDcDTO.ID.Value Then    'sopdoc
                        Session.Context.RndvStDc.RemoveFast(Session.Context, lStDc)
                    End If
                End If
            Next

            ' Passing Nothing only clears the existing SOP links.
            If aNewSOPDocument IsNot Nothing Then
                ' ID and Version must both have values, since .Value is read. The link takes its
                ' keys from the loaded document.
                Dim lOldDC As RnD.Model.EF.RndvDc = GetDocument(aNewSOPDocument.ID.Value, aNewSOPDocument.Version.Value)
                Session.Context.RndvStDc.AddFast(Session.Context, New RnD.Model.EF.RndvStDc With {.ST = aSampleTypeId, .VERSION = aSampleTypeVersion, .DC = lOldDC.DC, .DC_VERSION = lOldDC.VERSION, .ASSIGN_BY = Session.User.UserId, .ASSIGN_DATE = TimeZone.ClientTimeZoneNow, .LAST_COMMENT = aNewSOPDocument.LastComment})
            End If
        End Sub

    End Class


End Namespace
