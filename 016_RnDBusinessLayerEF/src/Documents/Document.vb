' Provides document lookups for the business layer: document types available to an object type, a
' document type found by description, the file types allowed for a document type, and checks on an
' uploaded file's extension and size. Every query runs against the session's Entity Framework
' context passed to the base class. VerifyExtension maps an extension to a file type id, and
' VerifyExtensionSize then reads that file type's size limit through GetFileType.
Imports System.Data.Entity

Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Extendable
Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Documents

    Public Class Document : Inherits BusinessObject
        Implements IDocument


#Region "Constructor"

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Interface implementation"

        ''' <summary>
        ''' Returns a deferred query, so it runs only when enumerated. Sorting IS_DEFAULT descending
        ''' places the type flagged as default ahead of the others.
        ''' </summary>
        Public Function GetDocumentTypesBasedOnObjectType(aObjectType As ObjectType) As IQueryable(Of DocumentTypeDTO) Implements IDocument.GetDocumentTypesBasedOnObjectType
            Return (From lRndvObDcTp In Me.Session.Context.RndvObDcTp
                    Where lRndvObDcTp.OBJECT = aObjectType
                    Order By lRndvObDcTp.IS_DEFAULT Descending
                    Select lRndvObDcTp.RndvDcTp).Select(Function(x) New DocumentTypeDTO() With {.ID = x.DC_TP,
                                                                                                 .CodeMask = x.DC_UC,
                                                                                                 .Description = x.DESCRIPTION})
        End Function

        ''' <summary>
        ''' Looks first in the context's Local set of already tracked entities, which avoids a
        ''' database round trip and also finds types added but not yet saved.
        ''' </summary>
        Public Function GetDocumentTypeByDescription(aDocumentTypeDescr As String) As DocumentTypeDTO Implements IDocument.GetDocumentTypeByDescription

            'Retrieve the document type
            Dim lRndvDcTp As RndvDcTp = Me.Session.Context.RndvDcTp.Local.FirstOrDefault(Function(x) x.DESCRIPTION = aDocumentTypeDescr)
            If lRndvDcTp Is Nothing Then
                ' Falls back to the database only when nothing tracked matches. Nothing is
                ' returned when neither source has the description.
                lRndvDcTp = (From x In Me.Session.Context.RndvDcTp
                             Where x.DESCRIPTION = aDocumentTypeDescr).FirstOrDefault
            End If
            If (lRndvDcTp IsNot Nothing) Then
                Return New DocumentTypeDTO() With { _
                   .ID = lRndvDcTp.DC_TP, _
                   .CodeMask = lRndvDcTp.DC_UC, _
                   .Description = lRndvDcTp.DESCRIPTION}
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Deferred query over the link table between document types and file types, projected to
        ''' DTOs by CustomMapper.
        ''' </summary>
        Public Function GetFileTypes(aDocumentTypeId As Decimal) As IQueryable(Of FileTypeDTO) Implements IDocument.GetFileTypes
            Return (From lRndvDcTpFlTp In Me.Session.Context.RndvDcTpFlTp
                    Where lRndvDcTpFlTp.DC_TP = aDocumentTypeId
                    Select lRndvDcTpFlTp.RndvFlTp).Select(CustomMapper.RndvFlTp_Dto)
        End Function

        Public Function GetFileType(aFileType As Decimal) As FileTypeDTO Implements IDocument.GetFileType
            Dim lRndvFlTp As RndvFlTp = Me.Session.Context.RndvFlTp.FindFast(Me.Session.Context, aFileType)

            Return New FileTypeDTO() With {.ID = lRndvFlTp.FL_TP,
                                           .MaximumFileSize = lRndvFlTp.MAX_FILE_SIZE,
                                           .Description = lRndvFlTp.DESCRIPTION}
        End Function

        ''' <summary>
        ''' VerifyExtension
        ''' </summary>
        ''' <param name="aDocumentType">aDocumentTypeId</param>
        ''' <param name="aExtension">aExtension</param>
        ''' <returns>aFileTypeId if extension found and null/nothing in the case file extension not exists</returns>
        Public Function VerifyExtension(aDocumentType As Decimal, aExtension As String) As Decimal Implements IDocument.VerifyExtension
            ' Lowercasing both sides makes the extension match case-insensitive. When several
            ' allowed file types share an extension, FirstOrDefault takes one without any defined
            ' order.
            Dim lMatchedDcTpFlTp As RndvDcTpFlTp = (From lRndvDcTpFltp In Me.Session.Context.RndvDcTpFlTp
                                                    Join lRndvFlTpExt In Me.Session.Context.RndvFlTpExt
                                                        On lRndvDcTpFltp.FL_TP Equals lRndvFlTpExt.FL_TP
                                                    Where lRndvFlTpExt.EXTENSION.ToLower = aExtension.ToLower AndAlso lRndvDcTpFltp.DC_TP = aDocumentType
                                                    Select lRndvDcTpFltp).FirstOrDefault

            If (lMatchedDcTpFlTp Is Nothing) Then
                ' The return type is a non-nullable Decimal, so Nothing comes back as 0 here, not
                ' as null.
                Return Nothing
            End If

            Return lMatchedDcTpFlTp.FL_TP
        End Function

        Public Sub VerifyExtensionSize(aContentLenght As Long?, aFileTypeId As Decimal) Implements IDocument.VerifyExtensionSize
            Dim lFileType As RnD.BusinessLayer.Interfaces.Model.FileTypeDTO = GetFileType(aFileTypeId)
            ' A missing content length makes the comparison below Nothing, which If treats as
            ' False, so no exception is thrown. The same happens when the file type has no maximum
            ' size.
            Dim lImportFileSize As Decimal? = aContentLenght
            Dim lFileTypeSize As Decimal? = lFileType.MaximumFileSize
            Dim lMultipleFactor As Decimal = 1024

            ' MAX_FILE_SIZE is stored in kilobytes. For example, 2048 becomes 2,097,152 bytes, so
            ' a 3,000,000-byte file is rejected.
            lFileTypeSize = lFileTypeSize * lMultipleFactor 'Convert FML file size DB field to bytes

            If lImportFileSize > lFileTypeSize Then
                Throw New Exception(String.Format("The size of the file exceeds the maximum allowed size for File type '{0}'", lFileType.Description))
            End If
        End Sub

#End Region

    End Class

End Namespace
