' Paging values posted by a Kendo grid: a page number and page size next to skip and take offsets.
Imports RnD.BusinessLayer.Interfaces.PivotTable.HierarchicalGrid

Namespace PivotTable
	Public Class KendoGridPost
		Public Property Page As Integer
		Public Property PageSize As Integer
		Public Property Skip As Integer
		Public Property Take As Integer
	End Class
End Namespace
