' Reads reports per task id and version and saves new against old under a nullable parent.
Imports RnD.BusinessLayer.Interfaces.Model
Public Interface ITaskReports

    Sub Update(newReports As List(Of TaskReportDTO), oldReports As List(Of TaskReportDTO), aParentID As Decimal?, aParentVersion As Decimal?)

    Function GetReportsForTask(aTaskId As Decimal, aTaskVersion As Decimal) As IEnumerable(Of TaskReportDTO)

End Interface
