' Custom generator that produces one component label from a specification component list and label
' options.
Imports RnD.Model.Belmebex

Namespace CustomFunctionTypes
  Public Interface ICustomComponentLabelGenerator
    Inherits Common.CustomFunctions.IBaseCustomFunction

    ''' <summary>
    ''' aCrossContaminants defaults to Nothing, matching the optional argument of GetComponentLabel
    ''' in the specification procedures.
    ''' </summary>
    Function GenerateLabel(ByVal aComponents As Global.RnD.Model.ISpecificationComponentList,
                           ByVal aOptions As Global.RnD.Model.Belmebex.IComponentLabelOptions,
                           Optional ByVal aCrossContaminants As List(Of Model.ICrossContaminant) = Nothing) As Global.RnD.Model.Belmebex.IComponentLabel

  End Interface
End Namespace
