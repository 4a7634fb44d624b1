' Declares frame lookup, paging, editing and versioning. Most calls carry a context decimal beside
' the id and version. GetHeaders pages with task filters, an order string and skip/take, and it
' takes optional layout fields and a count flag. GetFrameInfo and GetFrameContexts look a frame up
' by a string value.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Belmebex.Frame

''' <summary>
''' Exposes the methods related to frame business object.
''' </summary>
Public Interface IFrame

    Function GetHeader(aId As Decimal, aVersion As Decimal) As FrameHeaderDTO
    Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aLayoutFields As List(Of String) = Nothing, Optional aIncludeCount As Boolean = False) As ODataWrapper(Of FrameHeaderDTO)
    Function GetFrameHeader() As List(Of FrameFullDTO)
    Function GetFrameInfo(aFrameValue As String) As FrameHeaderDTO
    Function GetFrameContexts(aFrameValue As String) As FrameSelectionDTO
    Function GetFrameHeaderAttribute() As List(Of FrameFullDTO)

    Function GetFull(aId As Decimal, aVersion As Decimal, aContext As Decimal) As FrameFullDTO
    Sub UpdateFrame(aNewFrame As FrameFullDTO, aOldFrame As FrameFullDTO)
    Function CreateFrame() As FrameFullDTO

    ''' <summary>
    ''' Takes a nullable id and version plus the context, as GetEditableVersion does.
    ''' </summary>
    Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?, aContext As Decimal) As FrameFullDTO
    Function GetEditableVersion(aId As Decimal?, aContext As Decimal) As FrameFullDTO

End Interface

End Namespace
