' Entity row that ties a cell, plus a row index, to nullable SAVE_* reference values, a CREATE_NEW
' flag string, a SAVE_ID and a save type. Its key has ten EntityKey-ordered parts, the last being
' INDEX_Y, so one cell can have several rows that differ only by that index. As in the input
' entity, the save type is stored only as a description string, and SAVE_TP converts it in both
' directions. ToString passes the whole object to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums

Public Class RndvScMeCellListOutput
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules

    ''' <summary>
    ''' Sole storage for the save type, holding the enum's description text.
    ''' </summary>
    Private _SAVE_TP_STR As String

    Public Sub New()

    End Sub

#Region "Implements RnD.Common.IEntity"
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
    <Attributes.EntityKey(8)>
    Public Property REANALYSIS As Decimal
    <Attributes.EntityKey(9)>
    Public Property CELL As Decimal
    ''' <summary>
    ''' INDEX_Y is the tenth key part. Rows for the same SC through CELL values are told apart by it
    ''' alone.
    ''' </summary>
    <Attributes.EntityKey(10)>
    Public Property INDEX_Y As Decimal

    Public Property SAVE_PG As Decimal?
    Public Property SAVE_PGNODE As Decimal?
    Public Property SAVE_PP_VERSION As Decimal?
    Public Property SAVE_PA As Decimal?
    Public Property SAVE_PANODE As Decimal?
    Public Property SAVE_PR_VERSION As Decimal?
    Public Property SAVE_ME As Decimal?
    Public Property SAVE_MENODE As Decimal?
    Public Property SAVE_MT_VERSION As Decimal?
    Public Property SAVE_EQ As Decimal?
    Public Property SAVE_EQ_VERSION As Decimal?
    Public Property SAVE_IDNODE As Decimal?
    Public Property SAVE_REANALYSIS As Decimal?
    Public Property CREATE_NEW As String
    ''' <summary>
    ''' Obsolete warns against direct use, and the protected setter limits outside writes to
    ''' SAVE_TP.
    ''' </summary>
    <Obsolete>
    Public Property SAVE_TP_STR As String
        Get
            Return _SAVE_TP_STR
        End Get
        Protected Set(value As String)
            _SAVE_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Each read runs ConvertSaveType on the stored string, and each write stores GetDescription,
    ''' so the two must map values the same way.
    ''' </summary>
    Public Property SAVE_TP As RnD.Common.Enums.SaveType
        Get
            Return Enums.EdmFunctions.ConvertSaveType(Me.SAVE_TP_STR)
        End Get
        Set(value As RnD.Common.Enums.SaveType)
            Me.SAVE_TP_STR = value.GetDescription
        End Set
    End Property
    Public Property SAVE_ID As String
#End Region
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
