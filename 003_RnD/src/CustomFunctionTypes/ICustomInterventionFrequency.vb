' Custom intervention frequency: computes a decimal frequency for an equipment intervention and
' reports the units it uses.
Imports RnD.Common.Model

Namespace CustomFunctionTypes
  Public Interface ICustomInterventionFrequency
    Inherits Common.CustomFunctions.IBaseCustomFunction

    Function EvaluateCustomInterventionFrequency(ByVal aIntervention As Model.IEquipmentIntervention) As Decimal
    Function GetCustomInterventionFunctionUnits() As CustomFunctionUnitsDTO
  End Interface
End Namespace
