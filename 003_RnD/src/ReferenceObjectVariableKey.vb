Option Explicit On
Option Strict On

''' <summary>
''' Multiple inputs can be selected for a reference object method cell or a
''' reference object specification criterion. In order to make use of the correct
''' selected inputs in the specific reference object source, additional information
''' is required to append to the custom calculation parameter key. These two enums
''' cover the cases currently existing.
''' </summary>
''' <remarks></remarks>
Public Enum ReferenceObjectVariableKey
    ''' <summary>
    ''' Data is fixed at 0 and later members count up from it. Inserting a member in the middle
    ''' shifts every later value.
    ''' </summary>
    Data = 0
    Range
    Logic
    LogicRef
    LowerLimit
    UpperLimit
    OutlierIndicator
    Indicator
    SpecificationCriterion
    Measurement
    CustomTypeDetails
End Enum

Public Enum ReferenceObjectParameters
    Parameter
    ParameterValue
End Enum
