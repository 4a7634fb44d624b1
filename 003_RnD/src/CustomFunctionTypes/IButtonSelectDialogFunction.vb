' OnDialogOpen receives and returns task key definitions for the source card. Execute then takes a
' JSON string and a destination card.
Imports RnD.Model

Namespace CustomFunctionTypes
  Public Interface IButtonSelectDialogFunction
    Inherits IButton

    Function OnDialogOpen(aSource As IInfoCard, aTaskKeys As List(Of ITaskKeyDefinition)) As List(Of ITaskKeyDefinition)
    Function Execute(aJson As String, aDestination As IInfoCard) As IButtonResult
  End Interface
End Namespace
