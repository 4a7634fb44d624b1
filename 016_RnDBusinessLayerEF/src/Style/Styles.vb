' Reads visual style definitions through the session's Entity Framework context and saves
' chart-type specific style values. GetStyles and GetStyleOptions filter the style views by visual
' style. GetChartTypeStyles starts from the default definitions and lets a matching chart-type row
' replace each default's value. Update compares the new and old lists, and only if they differ
' does it pass each new style, paired with its old counterpart, to a Style object that is created
' on first use.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Style
Imports RnD.Common.Enums
Imports RnD.Model.EF
Namespace Style
	Public Class Styles
		Inherits BusinessObject
		Implements IStyles

		Friend Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

		Public Function GetStyles(ByVal aVisualStyle As String) As System.Collections.Generic.IEnumerable(Of StyleDto) _
			Implements IStyles.GetStyles
			' The query is returned without being enumerated, so it runs when the caller iterates
			' it.
			Dim lStyles = Session.Context.RndvStyleDef.Where(Function(lStyle) lStyle.VISUAL_CF = aVisualStyle) _
				.Select(RndvStyleDef_Dto).OrderBy(Function(ox) ox.Sequence)
			Return lStyles
		End Function

		Public Function GetStyleOptions(ByVal aVisualStyle As String, ByVal aPropertyName As String) As List(Of String) _
			Implements IStyles.GetStyleOptions
			Dim lStyles = Session.Context.RndvStyleDefList.Where(
				Function(lStyle) lStyle.VISUAL_CF = aVisualStyle AndAlso lStyle.PROP_NAME = aPropertyName) _
				.Select(Function(lStyle) lStyle.PROP_VALUE).ToList
			Return lStyles
		End Function

		Public Function GetChartTypeStyles(ByVal aVisualStyle As String, ByVal aChartTypeId As Decimal,
		                                   ByVal aChartTypeVersion As Decimal) As IEnumerable(Of StyleDto) _
			Implements IStyles.GetChartTypeStyles

			Dim lNewStyles As New List(Of StyleDto)

			Dim lLevelDefault =
					Session.Context.RndvStyleDef.Where(Function(lStyle) lStyle.VISUAL_CF = aVisualStyle) _
					.Select(RndvStyleDef_Dto).OrderBy(Function(ox) ox.Sequence) _
					.ThenBy(Function(ox) ox.PropertyName)

			Dim lLevelCystyles =
				Session.Context.RndvCyStyle.Where(Function(lCyStyle) lCyStyle.VISUAL_CF = aVisualStyle AndAlso lCyStyle.CY = aChartTypeId AndAlso lCyStyle.VERSION = aChartTypeVersion) _
				.Select(RndvCyStyle_Dto).OrderBy(Function(ox) ox.Sequence).ThenBy(Function(ox) ox.PropertyName)

			' If the default Color is Blue and a chart-type row sets Color to Red, Red is
			' returned; with no such row, Blue stays. When several rows match, only the first in
			' Sequence and then PropertyName order is used.
			For Each lDefaultStyle In lLevelDefault
				Dim lOverrides =
						From lStyle In lLevelCystyles _
						Where lStyle.VisualStyle = lDefaultStyle.VisualStyle And lStyle.PropertyName = lDefaultStyle.PropertyName
				If lOverrides.Any Then
					lDefaultStyle.PropertyValue = lOverrides.First().PropertyValue
				End If
				lNewStyles.Add(lDefaultStyle)
			Next

			Return lNewStyles
		End Function

		Public Sub Update(ByVal aNewStyles As IEnumerable(Of StyleDto), ByVal aOldStyles As IEnumerable(Of StyleDto),
		                  ByVal aId As Decimal?, ByVal aVersion As Decimal?) _
			Implements IStyles.Update

			' Unchanged lists skip Save entirely, so no update is issued.
			If CompareObjectsUtils.GetObjectComparer.Compare(aNewStyles, aOldStyles).Differences.Any Then
				Save(aNewStyles, aOldStyles, aId, aVersion)
			End If
		End Sub

		Private Sub Save(ByVal aNewStyles As IEnumerable(Of StyleDto), ByVal aOldStyles As IEnumerable(Of StyleDto),
		                 ByVal aId As Decimal?, ByVal aVersion As Decimal?)
			For Each lNewStyle In aNewStyles
				' lOldStyle is Nothing when no old style has the same VisualStyle and
				' PropertyName.
				Dim lOldStyle = aOldStyles.FirstOrDefault(Function(aX) aX.VisualStyle = lNewStyle.VisualStyle AndAlso _
					aX.PropertyName = lNewStyle.PropertyName)

				' aId and aVersion must both have values here, or .Value throws.
				Style.UpdateChartTypeStyle(lNewStyle, lOldStyle, aId.Value, aVersion.Value)
			Next
		End Sub

		''' <summary>
		''' Built once and reused with the same session.
		''' </summary>
		Private ReadOnly Property Style() As Style
			Get
				If mStyle Is Nothing Then
					mStyle = New Style(Session)
				End If
				Return mStyle
			End Get
		End Property

		Private mStyle As Style
	End Class
End Namespace
