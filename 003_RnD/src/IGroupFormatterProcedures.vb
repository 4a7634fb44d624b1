''' <summary>
''' Returns the label formatter for a component group and a function format type.
''' </summary>
Public Interface IGroupFormatterProcedures
    Function GetFormatter(aGroup As Model.IComponentGroup, functionFormat As Common.Enums.FunctionFormatType) As IGroupAndFunctionFormatter
End Interface
