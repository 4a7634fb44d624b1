' Loads a document from a link string of the form "id#serial" and copies it into a DocumentDTO. A
' second function builds on the first and keeps the result only when it is an image.
' GetImageFastByLink relies on GetDocumentFastByLink returning Nothing for empty or malformed
' links.
Imports System.Globalization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Common
Public Class DocumentHelper

    Public Shared Function GetDocumentFastByLink(ByVal aLink As String, aSessionContext As RnDConnection) As DocumentDTO
        Dim vDocument As DocumentDTO = Nothing

        If Not String.IsNullOrEmpty(aLink) Then

            ' The link must split into exactly two parts. For example, "12#3" gives id 12 and
            ' serial 3, while "12" or "1#2#3" leaves the result as Nothing. A non-numeric part
            ' makes Convert.ToDecimal throw a FormatException.
            Dim vLinkArray() As String = aLink.Split("#"c)
            If vLinkArray.Length = 2 Then
                'get keys from link
                Dim vDocId = Convert.ToDecimal(vLinkArray(0), CultureInfo.InvariantCulture)
                Dim vSerial = Convert.ToDecimal(vLinkArray(1), CultureInfo.InvariantCulture)

                'load doc from db by keys
                Dim vRndvDC As RndvDc = aSessionContext.RndvDc.FindFast(aSessionContext, vDocId, vSerial)

                'create dto from EF class and return it
                vDocument = New DocumentDTO
                CustomMapper.Map(vRndvDC, vDocument)
            End If

        End If

        Return vDocument
    End Function

    Public Shared Function GetImageFastByLink(ByVal aLink As String, aSessionContext As RnDConnection) As DocumentDTO
        Dim vDocument As DocumentDTO = GetDocumentFastByLink(aLink, aSessionContext)
        Dim vImage As DocumentDTO = Nothing

        If (vDocument IsNot Nothing) Then
            ' StartsWith(String) compares case-sensitively using the current culture, so only
            ' tooltips beginning with lowercase "image" qualify. Any other document gives Nothing.
            If vDocument.ToolTip.StartsWith("image") Then
                vImage = vDocument
            End If
        End If

        Return vImage
    End Function

End Class
End Namespace
