' Stores three values as raw strings and exposes each through a typed enum property. OBJECT,
' LOG_HS and AR convert their string backing property on every read, and on write they store the
' enum's description. The string properties are marked Obsolete and have protected setters, so
' outside code is steered to the typed wrappers while the strings remain the stored form. ToString
' is handed to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums

Public Class RndvObjects
    Inherits BaseEntity
    Implements IEntity

    Private _OBJECT_STR As String
    Private _LOG_HS_STR As String
    Private _AR_STR As String

    Public Property DESCRIPTION As String
    Public Property DEF_LC As Decimal?

    <Obsolete> Public Property OBJECT_STR As String
        Get
            Return _OBJECT_STR
        End Get
        Protected Set(ByVal value As String)
            _OBJECT_STR = value
        End Set
    End Property
    ''' <summary>
    ''' OBJECT is the only member marked as a key, and it holds no value of its own. Reads and
    ''' writes both pass through OBJECT_STR, so the key follows whatever string is stored there.
    ''' </summary>
    <Attributes.EntityKey(4)>
    Public Property [OBJECT] As Common.Enums.ObjectType
        Get
            Return Enums.EdmFunctions.ConvertObjectType(Me.OBJECT_STR)
        End Get
        Set(ByVal value As Common.Enums.ObjectType)
            Me.OBJECT_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete> Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Public Property LOG_HS As Common.Enums.NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(ByVal value As Common.Enums.NullableBool)
            Me.LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property
    Public Property AR As Common.Enums.AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(ByVal value As Common.Enums.AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
