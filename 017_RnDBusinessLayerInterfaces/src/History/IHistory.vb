' Declares history queries for audited objects. History can be fetched by an id list, version and
' type string with paging, optional merging and context keys, or from an IAuditable DTO. Counting
' is separate from fetching, so a pager can call GetHistoryCount with the same ids, type, merge
' flag and context keys it passes to GetHistory.
Imports System.Collections.Generic
Imports RnD.Common.History
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Enums
Namespace History


''' <summary>
''' Interface class for handling the history of objects
''' </summary>
Public Interface IHistory

    ''' <summary>
    ''' Takes a list of ids but a single version, so all the ids share one version value.
    ''' </summary>
    Function GetHistory(ByVal aObjectId As List(Of Decimal), ByVal aObjectVersion As Decimal, 
                        ByVal aObjectType As String, ByVal aSkip As Integer, ByVal aTake As Integer,
                        Optional ByVal aIsMerged As Boolean = False, 
                        Optional ByVal aContextKeys As List(Of String) = Nothing) As IEnumerable(Of HistoryDTO)

    Function GetHistory(ByVal aDTO As IAuditable, ByVal aSkip As Integer, ByVal aTake As Integer) As IEnumerable(Of HistoryDTO)
    Function GetMergedHistory(ByVal aDTO As IAuditable, ByVal aSkip As Integer, ByVal aTake As Integer) As IEnumerable(Of HistoryDTO)

    ''' <summary>
    ''' Detail rows are built from a JSON string rather than from keys.
    ''' </summary>
    Function GetHistoryDetails(ByVal aJsonDTO As String) As IEnumerable(Of HistoryDetailsDTO)

    ''' <summary>
    ''' Skip and take default to -1 when omitted.
    ''' </summary>
    Function GetRequestClassHistory(Optional ByVal aSkip As Integer = -1,
                                    Optional ByVal aTake As Integer = -1) As IEnumerable(Of HistoryDTO)

    Function GetHistoryCount(ByVal aObjectId As List(Of Decimal), ByVal aObjectVersion As Integer, ByVal aObjectType As String,
                             ByVal aIsMerged As Boolean,
                             Optional ByVal aContextKeys As List(Of String) = Nothing) As Integer

End Interface

End Namespace
