Imports PostSharp.Patterns.Model
Imports RnD.BusinessLayer.Interfaces.Chart
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.AccessRight

Namespace Chart
Public Class ChartAccessRights
    Inherits AccessRights
    Implements IChartAccessRights

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="aSession"></param>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Get the headers with access rights to the chart
    ''' </summary>
    ''' <param name="aChartId">The unique identifier of the chart you want access rights for</param>
    ''' <returns>List of AccessRightDTO</returns>
    ''' <remarks>FSDP014</remarks>
    <ChartLicense>
    Public Function GetHeaders(ByVal aChartId As Decimal?) As List(Of AccessRightDTO) Implements IChartAccessRights.GetHeaders
        ' Loads every access-right row of the chart before mapping. A chart with no rows gives an
        ' empty list, not an error.
        Dim lChartAccessRights = (From lAr In Session.Context.RndvChAc Where lAr.CH = aChartId Select lAr).ToList()
        Return MapEntitites(lChartAccessRights)
    End Function

    ''' <summary>
    ''' Writes the differences between the old and the new access rights of the chart, as
    ''' ChartTypeAccessRights.Update does for chart types.
    ''' </summary>
    <ChartLicense>
    Friend Sub Update(ByVal aNewAccessRights As List(Of AccessRightDTO), ByVal aOldAccessRights As List(Of AccessRightDTO), ByVal aChartId As Decimal)
        Dim lChart As RndvCh = Session.Context.RndvCh.FindFast(Session.Context, aChartId)
        If lChart Is Nothing Then Throw New RnD.Common.Exceptions.BusinessException(String.Format("Chart with ID: '{0}' was not found!", aChartId))
        SetAccessRights(aNewAccessRights, aOldAccessRights, lChart)
    End Sub

End Class
End Namespace
