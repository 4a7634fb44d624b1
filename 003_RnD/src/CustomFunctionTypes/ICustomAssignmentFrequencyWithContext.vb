' Custom assignment-frequency check that returns a Boolean for an association, given a
' customisation object as context.
Namespace CustomFunctionTypes
  Public Interface ICustomAssignmentFrequencyWithContext
    Inherits Common.CustomFunctions.IBaseCustomFunction
    Function GetCustomAssignmentResult(aAssociation As RnD.Common.AssignmentFrequency.IHasAssignmentFrequency, ByVal aContext As RnD.Model.IStandardCustomizationObject) As Boolean
  End Interface
End Namespace
