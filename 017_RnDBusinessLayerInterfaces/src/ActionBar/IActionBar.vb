' Lists the metadata of custom action-bar buttons, and runs a custom function, picked by its short
' description string, over a list of DTOs, returning an ActionBarButtonResult.
Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common.Interfaces
Imports RnD.Common.Model.ActionBarButtons
Imports RnD.Model.EF

Namespace ActionBar
Public Interface IActionBar

    Function GetCustomActionBarButtons() As List(Of ActionBarButtonMetadataDTO)

    Function ExecuteActionBarCustomFunction(aCustomFunctionShortDescription As String, aBaseDTO As List(Of IBaseDTO)) As ActionBarButtonResult

End Interface
End Namespace
