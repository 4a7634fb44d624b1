' Reads document data from the entity context and returns it as DTOs for the document business
' object. It covers a MIME type lookup by file type and extension, paged and filtered header lists
' with counts, single and full headers, and headers looked up by document type name or by file
' name. The list and count methods hand filtering, paging, ordering and counting to
' DynamicQueryHelper with a CustomMapper projection. GetHeaders and GetCount turn scanned ids into
' a filter through FindSingleElementByIdImplementation, and GetHeaders also widens its projection
' with layout attributes through MapAttributesFromLayout before it queries.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Base.Aspects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Formatters
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.Interfaces.Documents
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF

Namespace Documents
Partial Public Class Document
    Inherits BusinessObject
    Implements IDocument


#Region "Document Related Fucntions"

    <MultiExpressionQuery>
    Public Function GetMimeType(aFileTypeId As Decimal, aExtension As String) As String Implements IDocument.GetMimeType

        Dim lMimeType As String
        Dim lFlTpExt As RndvFlTpExt

        ' Both sides are lowercased, so the extension matches whatever its case: ".PDF" finds a
        ' row stored as "pdf" for the same file type. When several rows match, only the first is
        ' used.
        lFlTpExt = (From lRndvFlTpExt In Session.Context.RndvFlTpExt
                    Where lRndvFlTpExt.FL_TP = aFileTypeId AndAlso lRndvFlTpExt.EXTENSION.ToLower = aExtension.ToLower
                    Select lRndvFlTpExt).FirstOrDefault
        ' A missing pairing raises a BusinessException that carries the translated message
        ' formatted with the extension. The method never returns Nothing.
        If lFlTpExt Is Nothing Then
            Throw New BusinessException(String.Format(Me.GetTranslatedException("MIMETypeNotFound"), aExtension))
        End If
        lMimeType = lFlTpExt.MIME_TYPE

        Return lMimeType
    End Function

    <MultiExpressionQuery>
    Public Function GetDocumentHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aIncludeCount As Boolean = False, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of DocumentHeaderDTO) Implements IDocument.GetDocumentHeaders
        ' There is no scan filter here, and the count is included only when the caller asks for
        ' it.
        Return DynamicQueryHelper.GetHeaders(Of RndvDc, DocumentHeaderDTO)(aTaskFilters, CustomMapper.RndvDc_HeaderDto, aOrderBy, aSkip, aTake, Nothing, aIncludeCount, aFilterExpression, Nothing)
    End Function

    <MultiExpressionQuery>
    Public Function GetDocuments(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer) As ODataWrapper(Of DocumentDTO) Implements IDocument.GetDocuments
        ' Uses the full DTO mapping, never includes a count and applies no free filter expression.
        Return DynamicQueryHelper.GetHeaders(Of RndvDc, DocumentDTO)(aTaskFilters, CustomMapper.RndvDc_Dto, aOrderBy, aSkip, aTake, Nothing, False, Nothing, Nothing)
    End Function

    <MultiExpressionQuery>
    Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements() As Decimal = Nothing, Optional aIncludeCount As Boolean = False, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of DocumentDTO) Implements IDocument.GetHeaders


        ' For each scanned id, the delegate builds an equality predicate on DC, and the helper
        ' combines these into one scan filter.
        Dim lFindDelegate As DynamicQueryHelper.FindSingleElementById(Of RndvDc, Decimal) = AddressOf FindSingleElementByIdImplementation
        Dim lScanExpression As Expression(Of Func(Of RndvDc, Boolean)) = Nothing

        ' With no scanned elements the filter stays Nothing and the list is not restricted.
        If aScannedElements IsNot Nothing Then
            lScanExpression = DynamicQueryHelper.GetScanningExpression(Of RndvDc, Decimal)(aScannedElements, lFindDelegate)
        End If

        Dim lMapExpression As Expression(Of Func(Of RndvDc, DocumentDTO)) = CustomMapper.RndvDc_Dto

        ' The layout's field list yields the attribute ids that the projection must also fill. An
        ' empty id list leaves the base mapping unchanged.
        Dim lAdditionalFields = LayoutHelpers.AdditionalMappingFields(aLayoutFields)
        MapAttributesFromLayout(lAdditionalFields.AttributeIds, lMapExpression)

        Dim lResult = DynamicQueryHelper.GetHeaders(Of RndvDc, DocumentDTO)(aTaskFilters, lMapExpression, aOrderBy, aSkip, aTake, lScanExpression, aIncludeCount, aFilterExpression, Nothing)

        'we create a custom "OrderBy" in the case of a scanned list of elements
        DynamicQueryHelper.OrderByBarcodeScanWhenNeeded(aOrderBy, aScannedElements, lResult)

        Return lResult
    End Function

    ''' <summary>
    ''' The document version as a DTO, without access rights or attributes; Nothing when no such
    ''' version exists.
    ''' </summary>
    Public Function GetHeader(aDocument As Decimal, aDocumentVersion As Decimal) As DocumentDTO Implements IDocument.GetHeader
        Return Session.Context.RndvDc.Where(Function(x) x.DC = aDocument AndAlso x.VERSION = aDocumentVersion).Select(CustomMapper.RndvDc_Dto).FirstOrDefault()
    End Function

    ''' <summary>
    ''' The header with the version's access rights and attributes; Nothing when no such version
    ''' exists.
    ''' </summary>
    Public Function GetFull(aDocument As Decimal, aDocumentVersion As Decimal) As DocumentDTO Implements IDocument.GetFull
        Dim lResult As DocumentDTO = GetHeader(aDocument, aDocumentVersion)
        If lResult IsNot Nothing Then
            ' A header that was not found skips both lookups. The access rights are materialized
            ' with ToList, and the attributes are assigned exactly as returned.
            lResult.AccessRights = AccessRights.GetHeaders(aDocument, aDocumentVersion).ToList()
            lResult.Attributes = Attributes.GetHeaders(aDocument, aDocumentVersion)
        End If
        Return lResult
    End Function

    Public Function GetHeadersByDocumentType(aDocumentTypeDescription As String) As IQueryable(Of DocumentHeaderDTO) Implements IDocument.GetHeadersByDocumentType

        ' Only the first document type with that exact description is used. An unknown description
        ' yields an empty queryable rather than Nothing, so callers can still compose on it.
        Dim lDcTp = Session.Context.RndvDcTp.Where(Function(x) x.DESCRIPTION = aDocumentTypeDescription).FirstOrDefault
        If lDcTp IsNot Nothing Then
            ' The query is deferred and runs only when the caller enumerates it.
            Return Session.Context.RndvDc.Where(Function(x) x.DC_TP = lDcTp.DC_TP).Select(CustomMapper.RndvDc_HeaderDto)
        Else
            Return Enumerable.Empty(Of DocumentHeaderDTO)().AsQueryable
        End If


    End Function

    Friend Shared Function FindSingleElementByIdImplementation(aScannedElement As Decimal) As Expression(Of Func(Of RndvDc, Boolean))
        ' The lambda captures the id, so each scanned value gets its own predicate.
        Return Function(x) x.DC = aScannedElement
    End Function

    Public Function GetExistingFiles(aFileNames As List(Of String)) As IQueryable(Of DocumentHeaderDTO) Implements IDocument.GetExistingFiles

        ' Duplicate names are dropped before the Contains filter. Matching is against DESCRIPTION
        ' as stored, and the results come back in descending description order, so "b.txt" comes
        ' before "a.txt".
        Dim lFileNames As List(Of String) = aFileNames.Distinct.ToList

        Dim lResult = Session.Context.RndvDc.Where(Function(x) lFileNames.Contains(x.DESCRIPTION)).Select(CustomMapper.RndvDc_HeaderDto)

        Return lResult.OrderByDescending(Function(x) x.Description)

    End Function


    <MultiExpressionQuery()>
    Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, Optional aScannedElements() As Decimal = Nothing, Optional aFilterExpression As String = Nothing) As Integer Implements IDocument.GetCount

        ' Builds the same scan filter as GetHeaders, so the count covers the same rows that the
        ' list would return.
        Dim lFindDelegate As DynamicQueryHelper.FindSingleElementById(Of RndvDc, Decimal) = AddressOf FindSingleElementByIdImplementation
        Dim lScanExpression As Expression(Of Func(Of RndvDc, Boolean)) = Nothing

        If aScannedElements IsNot Nothing Then
            lScanExpression = DynamicQueryHelper.GetScanningExpression(Of RndvDc, Decimal)(aScannedElements, lFindDelegate)
        End If

        Return DynamicQueryHelper.GetCount(Of RndvDc, DocumentDTO)(aTaskFilters, CustomMapper.RndvDc_Dto, aOrderBy, lScanExpression, aFilterExpression, Nothing)

    End Function

#End Region

    ''' <summary>
    ''' The mapping is passed ByRef and replaced with one that also fills Attributes with the
    ''' document's values of the layout's attributes, ordered by value; an empty id list leaves it
    ''' untouched (as the sample and request lists map theirs).
    ''' </summary>
    Private Sub MapAttributesFromLayout(ByVal aAttributeIds As ICollection(Of Decimal), ByRef aDocumentMapping As Expression(Of Func(Of RndvDc, DocumentDTO)))
        Dim lAttributeIds = aAttributeIds
        ' With no ids the ByRef mapping is left untouched, so documents get no layout attributes.
        If lAttributeIds.Count > 0 Then
            ' Keeps only the document's attributes whose id is in the list, sorted by VALUE. For
            ' ids {5, 7} and a document with attributes 5, 6 and 7, Attributes holds 5 and 7. A
            ' missing RndvAu gives a Nothing Format and an empty Description.
            Dim lAttributeMapping As Expression(Of Func(Of RndvDc, DocumentDTO)) =
                Function(aSource As RndvDc) New DocumentDTO() With {
                    .Attributes = (CType(aSource.RndvDcAu, IEnumerable(Of RndvDcAu))).
                                Where(Function(lAu) lAttributeIds.Contains(lAu.AU)).
                                OrderBy(Function(lAu) lAu.VALUE).Select(
                                Function(lAu As RndvDcAu) New AttributeDTO() With {
                                    .ParentId = aSource.DC,
                                    .ParentVersion = aSource.VERSION,
                                    .ID = lAu.AU,
                                    .ObjectVersion = lAu.AU_VERSION,
                                    .Value = lAu.VALUE,
                                    .Format = If(lAu.RndvAu Is Nothing, Nothing, lAu.RndvAu.FORMAT),
                                    .Description = If(lAu.RndvAu Is Nothing, String.Empty, lAu.RndvAu.DESCRIPTION),
                                    .Sequence = lAu.AUSEQ
                                    })
                }
            ' The existing mapping is combined with the attribute mapping, and the result is
            ' written back through ByRef into the caller's variable.
            aDocumentMapping = RnD.BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(aDocumentMapping, lAttributeMapping)
        End If
    End Sub

End Class
End Namespace
