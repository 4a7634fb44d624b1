' Serves a request's pivot table in pages, as a header source and a data source that each take
' skip and take, plus an Update that saves a PivotTableSavableDataDTO.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace PivotTable
    Public Interface IPivotTable

#Region "Methods"

        Function GetHeaderDataSource(aRequestId As Decimal, aSkip As Integer, aTake As Integer) As RnDSuitePivotTableHeaderDTO

        Function GetDataSource(aRequestId As Decimal, aSkip As Integer, aTake As Integer) As PivotTableDataDTO

        Sub Update(aPivotTableSavableDataDto As PivotTableSavableDataDTO)

#End Region

    End Interface
End Namespace
