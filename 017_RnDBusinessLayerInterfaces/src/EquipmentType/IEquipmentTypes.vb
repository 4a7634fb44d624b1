Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace EquipmentType
    ''' <summary>
    ''' Provides Equipment type data from DB
    ''' </summary>
    Public Interface IEquipmentTypes
        ''' <summary>
        ''' Returns list of equipment type headers from DB
        ''' </summary>
        ''' <param name="aOqo">OData query options to filter returned data</param>
        Function GetHeaders(aOqo As ODataQueryOptions(Of EquipmentTypeHeaderDTO)) As IQueryable(Of EquipmentTypeHeaderDTO)

        ''' <summary>
        ''' Queries equipment type headers list using given odata filter
        ''' </summary>
        ''' <param name="aFilter">Filter string to be used in query</param>
        ''' <param name="aSkip">Number of elements to skip in list</param>
        ''' <param name="aTake">Number of elements to take from list</param>
        Function GetHeaders(aFilter As String, aSkip As Integer, ByVal aTake As Integer) As IQueryable(Of EquipmentTypeHeaderDTO)

    End Interface
End Namespace
