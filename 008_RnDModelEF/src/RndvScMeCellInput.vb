' Entity row that ties a cell, identified by decimal key properties carrying EntityKey ordinals,
' to nullable INPUT_* reference values and an input type. The input type is held only as a
' description string: the enum property INPUT_TP converts that string on every read and replaces
' it on every write. ToString hands the whole object to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums

Public Class RndvScMeCellInput
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules

    ''' <summary>
    ''' Sole storage for the input type, kept as the enum's description text rather than as an enum
    ''' value.
    ''' </summary>
    Private _INPUT_TP_STR As String

    Public Sub New()

    End Sub

#Region "Implements RnD.Common.IEntity"
    ''' <summary>
    ''' The number given to EntityKey marks this property's position within the entity's composite
    ''' key.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property SC As Decimal
    <Attributes.EntityKey(2)>
    Public Property PG As Decimal
    <Attributes.EntityKey(3)>
    Public Property PGNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Property PA As Decimal
    <Attributes.EntityKey(5)>
    Public Property PANODE As Decimal
    <Attributes.EntityKey(6)>
    Public Property [ME] As Decimal
    <Attributes.EntityKey(7)>
    Public Property MENODE As Decimal
    Public Property REANALYSIS As Decimal
    <Attributes.EntityKey(9)>
    Public Property CELL As Decimal
    Public Property INPUT_SOURCE As String
    Public Property INPUT_VERSION As Decimal?
    Public Property INPUT_PG As Decimal?
    Public Property INPUT_PGNODE As Decimal?
    Public Property INPUT_PP_VERSION As Decimal?
    Public Property INPUT_PA As Decimal?
    Public Property INPUT_PANODE As Decimal?
    Public Property INPUT_PR_VERSION As Decimal?
    Public Property INPUT_ME As Decimal?
    Public Property INPUT_MENODE As Decimal?
    Public Property INPUT_MT_VERSION As Decimal?
    Public Property INPUT_REANALYSIS As Decimal?
    ''' <summary>
    ''' Obsolete makes direct use a compiler warning, and the protected setter means outside code
    ''' can change the value only through INPUT_TP.
    ''' </summary>
    <Obsolete>
    Public Property INPUT_TP_STR As String
        Get
            Return _INPUT_TP_STR
        End Get
        Protected Set(value As String)
            _INPUT_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing is cached: each get runs ConvertInputType on the stored string. Each set stores
    ''' value.GetDescription, so a value survives a round trip only if the two functions agree.
    ''' </summary>
    Public Property INPUT_TP As RnD.Common.Enums.InputType
        Get
            Return Enums.EdmFunctions.ConvertInputType(Me.INPUT_TP_STR)
        End Get
        Set(value As RnD.Common.Enums.InputType)
            Me.INPUT_TP_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' Overridable lets Entity Framework substitute a proxy that lazily loads the related
    ''' RndvScMeCell.
    ''' </summary>
    Public Overridable Property RndvScMeCell As RndvScMeCell
#End Region
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
