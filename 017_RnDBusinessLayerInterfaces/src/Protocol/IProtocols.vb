' Declares protocol list queries: unpaged header and full queryables, and a task-filtered,
' ordered, skip-and-take page wrapped in an OData result.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Linq

Namespace Protocol
    Public Interface IProtocols

        
        Function GetProtocolsHeader() As IQueryable(Of ProtocolHeaderDTO)


        
        Function GetProtocolsFull() As IQueryable(Of ProtocolFullDTO)

        
        Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer) As ODataWrapper(Of ProtocolFullDTO)

    End Interface
End Namespace
