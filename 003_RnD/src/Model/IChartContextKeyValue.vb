Imports RnD.Common

Namespace Model
''' <summary>
''' Interface for the Chart Context key value
''' </summary>
Public Interface IChartContextKeyValue
    Inherits IStandardCustomizationObject

    '''' <summary>
    ''''  the sequence of the key/value
    '''' </summary>
    '''' <returns></returns>
    ReadOnly Property Sequence As Decimal
    ''' <summary>
    ''' The type of key
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property KeyType As Enums.ContextKeyType


    '''' <summary>
    ''''  the description of the key/value
    '''' </summary>
    '''' <returns></returns>
    ReadOnly Property Description As String
    ''' <summary>
    '''  the id of the key/value
    ''' </summary>
    ReadOnly Property Key As Decimal?

    ''' <summary>
    ''' the value of key/value
    ''' </summary>
    ReadOnly Property Value As String

End Interface
End Namespace
