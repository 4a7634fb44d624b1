' Command argument row for RP and VERSION holding an argument name, its value, a CF string and a
' value type; the key has only RP and VERSION.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Public Class RndvRpCmdArg
    Inherits Model.EF.BaseEntity
    Implements IEntity

    Private _VALUE_TP_STR As String

    <Attributes.EntityKey(1)> Public Property RP As Decimal
    <Attributes.EntityKey(2)> Public Property VERSION As Decimal
    <Obsolete> Public Property VALUE_TP_STR As String
        Get
            Return _VALUE_TP_STR
        End Get
        Protected Set(value As String)
            _VALUE_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Each read derives the type from VALUE_TP_STR via ConvertArgumentValueType; setting it stores
    ''' the enum's description in VALUE_TP_STR, whose setter is protected.
    ''' </summary>
    Public Property VALUE_TP As ArgumentValueType
        Get
            Return Enums.EdmFunctions.ConvertArgumentValueType([VALUE_TP_STR])
        End Get
        Set(value As ArgumentValueType)
            [VALUE_TP_STR] = value.GetDescription
        End Set
    End Property

    Public Property ARGUMENT As String
    Public Property [VALUE] As String
    Public Property CF As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
