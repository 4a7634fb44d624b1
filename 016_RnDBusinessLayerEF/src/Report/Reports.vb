' Serves lists of report headers as DTO queries over the session's database context. The
' parameterless overload reads the report view, keeps only rows whose ACTIVE flag is true, and
' orders by ID. The other overload passes a report type and task id to a database list function
' and orders its mapped results by Sequence.
Option Strict On
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common

Namespace Report

Public Class Reports
    Inherits BusinessObject
    Implements Global.RnD.BusinessLayer.Interfaces.Report.IReports

#Region "Constructor"
    Friend Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region
#Region "Methods"

    Public Function GetHeaders() As System.Linq.IQueryable(Of Global.RnD.BusinessLayer.Interfaces.Model.ReportHeaderDTO) Implements Global.RnD.BusinessLayer.Interfaces.Report.IReports.GetHeaders
        ' The query is only built here and runs when the caller enumerates the result.
        Return (From lRp In Session.Context.RndvRp
                Where lRp.ACTIVE = RnD.Common.Enums.NullableBool.True).Select(CustomMapper.RndvRpHeader_Dto).OrderBy(Function(x) x.ID)
    End Function
    Public Function GetHeaders(ByVal aReportType As String, ByVal aTaskId As Decimal) As System.Linq.IQueryable(Of Global.RnD.BusinessLayer.Interfaces.Model.ReportHeaderDTO) Implements Global.RnD.BusinessLayer.Interfaces.Report.IReports.GetHeaders
        Return Session.Context.RndfGetRpList(aReportType, aTaskId).Select(CustomMapper.RndfGetRpList_Result_Dto).OrderBy(Function(x) x.Sequence)
    End Function

#End Region


End Class
End Namespace
