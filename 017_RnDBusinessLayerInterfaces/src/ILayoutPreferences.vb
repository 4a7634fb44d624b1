' Contract reading the preferences of one layout version and saving them from a new and an old
' list.
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface ILayoutPreferences

	''' <summary>
	''' The parent id and version are nullable.
	''' </summary>
	Sub Update(newPreferences As List(Of LayoutPreferenceDTO), oldPreferences As List(Of LayoutPreferenceDTO), aParentID As Decimal?, aParentVersion As Decimal?)
	Function GetPreferencesForLayout(aLayoutId As Decimal, aLayoutVersion As Decimal) As IEnumerable(Of LayoutPreferenceDTO)

End Interface
