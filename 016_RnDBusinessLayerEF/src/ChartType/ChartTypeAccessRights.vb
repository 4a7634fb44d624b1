' Reads and updates the access rights of one chart type, identified by id and version, on top of
' the shared AccessRights base class. GetHeaders loads the matching RndvCyAc rows and maps them to
' DTOs. Update first finds the chart type entity, then passes the old and new lists to
' SetAccessRights.
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.ChartType
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace ChartType

    ''' <summary>
    ''' Chart type access related business functions
    ''' </summary>
    Public Class ChartTypeAccessRights
        Inherits AccessRights
        Implements IChartTypeAccessRights

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Overloads Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IChartTypeAccessRights.GetHeaders

            ' Only rows whose UP value is greater than -1 are returned, so rows with UP of -1 or
            ' lower never appear in the headers.
            Dim lChartTypeAccessRights = (From lAr In Me.Session.Context.RndvCyAc Where lAr.CY = aId AndAlso lAr.VERSION = aVersion AndAlso lAr.UP > -1 Select lAr).ToList()

            Return MapEntitites(lChartTypeAccessRights)

        End Function

        Friend Overloads Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?)

            'Get chart type
            Dim lChartType As RndvCy = Me.Session.Context.RndvCy.FindFast(Me.Session.Context, aId, aVersion)

            ' The lookup must succeed before SetAccessRights runs, because that call needs a real
            ' chart type entity to own the changes.
            If lChartType Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("ChartTypeAccessRights")))
            SetAccessRights(aNewAccessRights, aOldAccessRights, lChartType)

        End Sub

    End Class

End Namespace
