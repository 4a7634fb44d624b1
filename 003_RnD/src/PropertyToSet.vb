Option Explicit On
Option Strict On

''' <summary>
''' This is a list of potential properties to set across the system
''' </summary>
''' <remarks></remarks>
Public Enum PropertyToSet
    ''' <summary>
    ''' These take the implicit values 0 to 3 in declaration order.
    ''' </summary>
    Description
    Version
    State
    Origin
End Enum
