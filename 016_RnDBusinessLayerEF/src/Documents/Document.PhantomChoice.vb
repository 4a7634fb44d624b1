Imports LorriVio.Logger
Imports LorriVio.Logger.Aspects
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Enums

Namespace Documents
    Public Class Document
        Inherits BusinessObject
        Implements RnD.BusinessLayer.Interfaces.Documents.IDocument

        ''' <summary>
        ''' gets assigned document if exist for item or phantom doc from candidates
        ''' </summary>
        ''' <remarks>if user does not have read access to assigned doc, inactive doc, it returns first active doc available OR phantom doc</remarks>
        <Log()>
        Private Shared Function GetPhantomDocumentFromCandidates(aDocCandidates As List(Of AssignedDocumentDTO)) As AssignedDocumentDTO
            ' Only the first active candidate in list order is taken, and its version is not
            ' compared. An empty list falls through every step and returns Nothing.
            Dim oDocActive = aDocCandidates.FirstOrDefault(Function(x) x.Active = NullableBool.True)
            If oDocActive IsNot Nothing Then
                Return oDocActive
            End If
            Dim oDocInactive = aDocCandidates.Where(Function(x) x.AllowModify = AllowModify.Yes).ToList()
            If oDocInactive.Count > 0 Then
                ' The Count check guards Max, which throws on an empty sequence. On equal
                ' versions, the earliest candidate in the list wins.
                Dim maxVersion = oDocInactive.Max(Function(x) x.Version)
                Return oDocInactive.FirstOrDefault(Function(x) x.Version = maxVersion)
            End If
            ' Reached only when no candidate is active or allows update.
            Dim oDocHistoric = aDocCandidates.Where(Function(x) x.Historic = NullableBool.True).ToList()
            If oDocHistoric.Count > 0 Then
                Dim maxVersion = oDocHistoric.Max(Function(x) x.Version)
                Return oDocHistoric.FirstOrDefault(Function(x) x.Version = maxVersion)
            End If
            Return Nothing
        End Function

    End Class
End Namespace
