' Maps a contact row keyed by CONTACT, UP and US, whose AR value is stored as a string in the
' private field _AR_STR and exposed as an AccessRight enum through the AR property. ToString hands
' the instance to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvContactAc
    Inherits BaseEntity
    Implements IEntity

    Private _AR_STR As [String]

    '----------------
    ' Properties
    '----------------
    <EntityKey(1)>
    Public Property CONTACT() As Decimal    'NUMBER(7,0)            
    <EntityKey(2)>
    Public Property UP() As Decimal    'NUMBER(10,0)          
    <EntityKey(3)>
    Public Property US() As Decimal    'NUMBER(10,0)          
    <Obsolete>
    Public Property AR_STR() As [String]    'VARCHAR2(16)          
        Get
            Return _AR_STR
        End Get
        Protected Set(value As [String])
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Each read converts AR_STR again with EdmFunctions.ConvertAccessRight. Assigning stores the
    ''' enum's GetDescription text, so only the string is kept and outside code writes through this
    ''' property rather than the protected setter.
    ''' </summary>
    Public Property AR() As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set
            AR_STR = Value.GetDescription
        End Set
    End Property

    Public Overridable Property RndvContact() As RndvContact

    '------------
    ' Methods
    '------------

#Region "ToString"
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region


End Class
