Namespace Calculation
''' <summary>
''' Names the kind of object the current cell belongs to. The members have implicit values in
''' declared order, so inserting one shifts every later value.
''' </summary>
Public Enum CalculationObject
    BomInfoField    'Current cell is InfoField that belongs to current Bom
    ParameterSpecInfoField    'Current cell is an InfoField of parameter-specification
    InfoField   'Current cell is an InfoField
    ParameterSpecRow 'Current cell is a ParameterSpecRow
    BomItem  'Current cell is a bomItem
    ParameterSpecCell 'Current cell is one of the parameter grid cells
    BomGridCell 'Current cell is one of the bom grid cells
    BomHeader
    PrimitiveValue
    MethodCell
    FormulationMaterial
    FormulationParameter
    FormulationCalculatedParameter
    FormulationAttribute
    SpreadSheet
    FormulationPrice


End Enum
End Namespace
