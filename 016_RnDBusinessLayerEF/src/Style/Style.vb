' Reads and stores display style properties. A chart-type row (RndvCyStyle, keyed by visual style,
' chart type, version and property name) overrides a default row (RndvStyleDef, keyed by visual
' style and property name). Reads look for the chart-type row first and fall back to the default.
' Writes keep a chart-type row only while its value differs from the default, and set each touched
' row's WHAT to the add, update or delete description.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Style
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Style

Public Class Style
    Inherits Base.BusinessObject
    Implements IStyle

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend Function GetStyleDefDto(aVisualStyle As String, aPropertyName As String) As StyleDto Implements IStyle.GetStyleDefDto
        Dim pStyleDto As StyleDto = Nothing
        ' Returns Nothing when no default row exists. Otherwise the row is copied into a new
        ' StyleDto by CustomMapper.
        Dim pStyleDef = Me.Session.Context.RndvStyleDef.FindFast(Me.Session.Context, aVisualStyle, aPropertyName)
        If pStyleDef IsNot Nothing Then
            pStyleDto = New StyleDto
            CustomMapper.Map(pStyleDef, pStyleDto)
        End If
        Return pStyleDto
    End Function

    Friend Function GetChartTypeStyleDto(aChartType As Decimal, aChartTypeVersion As Decimal, aVisualStyle As String, aPropertyName As String) As StyleDto Implements IStyle.GetChartTypeStyleDto
        Dim pStyleDef = Me.Session.Context.RndvCyStyle.FindFast(Me.Session.Context, aVisualStyle, aChartType, aChartTypeVersion, aPropertyName)
        Dim pStyleDto As StyleDto = Nothing
        If pStyleDef IsNot Nothing Then
            pStyleDto = New StyleDto
            CustomMapper.Map(pStyleDef, pStyleDto)
        Else
            ' With no chart-type override, this falls back to the default style, so the result is
            ' Nothing only when neither row exists.
            Return Me.GetStyleDefDto(aVisualStyle, aPropertyName)
        End If
        Return pStyleDto
    End Function

    Public Function GetChartTypeStylePropertyValue(aChartType As Decimal, aChartTypeVersion As Decimal, aVisualStyle As String, aPropertyName As String) As String Implements IStyle.GetChartTypeStylePropertyValue
        Dim pValue As String = Nothing
        ' Uses the same lookup order as GetChartTypeStyleDto but returns only PROP_VALUE. The
        ' result is Nothing when neither row exists.
        Dim pStyleDef = Me.Session.Context.RndvCyStyle.FindFast(Me.Session.Context, aVisualStyle, aChartType, aChartTypeVersion, aPropertyName)
        If pStyleDef IsNot Nothing Then
            pValue = pStyleDef.PROP_VALUE
        Else
            Dim pDefStyleDef = Me.Session.Context.RndvStyleDef.FindFast(Me.Session.Context, aVisualStyle, aPropertyName)
            If pDefStyleDef IsNot Nothing Then
                pValue = pDefStyleDef.PROP_VALUE
            End If
        End If
        Return pValue
    End Function

    Public Sub UpdateChartTypeStyle(aNewStyle As StyleDto, aOldStyle As StyleDto, aChartType As Decimal, aChartTypeVersion As Decimal) Implements IStyle.UpdateChartTypeStyle
        ' Writes only when the comparer reports at least one difference between the new and old
        ' style. Identical styles leave the context untouched.
        If CompareObjectsUtils.GetObjectComparer(GetType(ChartTypeFullDTO)).Compare(aNewStyle, aOldStyle).Differences.Any Then
            UpdateOrAddChartTypeStyle(aNewStyle, aChartType, aChartTypeVersion)
        End If
    End Sub

    Private Sub UpdateOrAddChartTypeStyle(aNewStyle As StyleDto, aChartType As Decimal, aChartTypeVersion As Decimal)
        Dim pDefStyleDef = Me.Session.Context.RndvStyleDef.FindFast(Me.Session.Context, aNewStyle.VisualStyle, aNewStyle.PropertyName)
        Dim pChartStyle = Me.Session.Context.RndvCyStyle.FindFast(Me.Session.Context, aNewStyle.VisualStyle, aChartType, aChartTypeVersion, aNewStyle.PropertyName)
        ' For example, if the default value is Red and the new value is Red, an override would be
        ' redundant, so any existing chart row is marked deleted and removed. If the new value is
        ' Blue, the chart row is added or updated instead. With no default row, any value is kept
        ' as an override.
        If pDefStyleDef IsNot Nothing AndAlso pDefStyleDef.PROP_VALUE = aNewStyle.PropertyValue Then
            If pChartStyle IsNot Nothing Then
                pChartStyle.WHAT = What.Delete.GetDescription
                Me.Session.Context.RndvCyStyle.RemoveFast(Me.Session.Context, pChartStyle)
            End If
        Else
            If pChartStyle Is Nothing Then
                pChartStyle = New RndvCyStyle With {.CY = aChartType, .VERSION = aChartTypeVersion, .VISUAL_CF = aNewStyle.VisualStyle, .PROP_NAME = aNewStyle.PropertyName, .PROP_VALUE = aNewStyle.PropertyValue, .SEQ = aNewStyle.Sequence}
                pChartStyle.WHAT = What.Add.GetDescription
                Me.Session.Context.RndvCyStyle.AddFast(Me.Session.Context, pChartStyle)
            Else
                ' An existing override is changed in place, so its SEQ, CY and VERSION keep their
                ' stored values.
                pChartStyle.PROP_VALUE = aNewStyle.PropertyValue
                pChartStyle.WHAT = What.Update.GetDescription
            End If
        End If
    End Sub
End Class
End Namespace
