' Declares chart type contracts, where each chart type is addressed by id plus version. Covered
' are full or header reads, updates that compare a new DTO with an old one, creation of a type or
' a new version, fetching an editable version, and listing data point units. The companion
' interfaces list access rights and queryable headers.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace ChartType
    Public Interface IChartType
        Function GetFull(aChartTypeId As Decimal, aChartTypeVersion As Decimal) As ChartTypeFullDTO

        Function GetHeader(aChartTypeId As Decimal, aChartTypeVersion As Decimal) As ChartTypeHeaderDTO

        Sub UpdateChartType(aNewChartType As ChartTypeFullDTO, aOldChartType As ChartTypeFullDTO)

        Function CreateChartType() As ChartTypeFullDTO

        Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As ChartTypeFullDTO

        Function GetEditableVersion(aId As Decimal?) As ChartTypeFullDTO

        Function GetDataPointUnits() As List(Of String)
    End Interface

    Public Interface IChartTypeAccessRights
        Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)
    End Interface

    Public Interface IChartTypes
        ''' <summary>
        ''' Takes OData query options typed to the full DTO and returns IQueryable, so callers can
        ''' still compose further query operators.
        ''' </summary>
        Function GetHeaders(aOqo As ODataQueryOptions(Of ChartTypeFullDTO)) As IQueryable(Of ChartTypeFullDTO)
        Function GetHeadersAttributes() As IQueryable(Of ChartTypeFullDTO)

        Function GetFilteredHeaders(aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of ChartTypeHeaderDTO)

        Function GetChartTypesFull() As IQueryable(Of ChartTypeFullDTO)
    End Interface
End Namespace
