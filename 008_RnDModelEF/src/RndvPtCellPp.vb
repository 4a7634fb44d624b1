' Entity shaped like RndvPtCellIp, but PP and PP_VERSION fill the last two of its seven key parts.
' It also implements IConfigurationalEntityWithContext through a decimal CONTEXT and five string
' context keys. It uses the same RndvPtHs history table attribute, enables history in its
' constructor, locks WHAT once it holds the DV description, and exposes itself as its own
' auditable entity.
Imports System
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
<Attributes.HistoryTable(GetType(RndvPtHs))>
Public Class RndvPtCellPp
	Inherits BaseEntity

    Implements IEntity,
               IAuditable,
               IHasAuditableEntity,
        IConfigurationalEntityWithContext

#Region "Constructors"

	Public Sub New()
	    ' History is on by default for each new instance.
	    EnableHistory = True
	End Sub

#End Region

#Region "Primitive Properties"
    <Attributes.EntityKey(1)> _
    Public Property PT As Decimal

    <Attributes.EntityKey(2)> _
    Public Property VERSION As Decimal

    <Attributes.EntityKey(3)> _
    Public Property PTROW As Decimal

    <Attributes.EntityKey(4)> _
    Public Property PTCOLUMN As Decimal

    <Attributes.EntityKey(5)> _
    Public Property SEQ As Decimal

    <Attributes.EntityKey(6)> _
    Public Property PP As Decimal

    <Attributes.EntityKey(7)> _
    Public Property PP_VERSION As Decimal

    ''' <summary>
    ''' CONTEXT and its five keys have no EntityKey attribute, so they are not part of the entity's
    ''' identity.
    ''' </summary>
    Public Property CONTEXT As Decimal Implements IConfigurationalEntityWithContext.CONTEXT

    Public Property CONTEXT_KEY1 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY1

    Public Property CONTEXT_KEY2 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY2

    Public Property CONTEXT_KEY3 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY3

    Public Property CONTEXT_KEY4 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY4

    Public Property CONTEXT_KEY5 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY5

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
    Get
        Return mWHAT
    End Get
    Set(value As String)
        ' Guards against overwriting DV: if mWHAT already equals the description of What.DV, the
        ' new value is dropped without error; otherwise it is stored as given.
        If mWHAT <> Common.Enums.What.DV.GetDescription() Then
            mWHAT = value
        End If
    End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returning Me means that WHAT, TR_SEQ, EV_SEQ and EnableHistory on this object are the values
    ''' read through IHasAuditableEntity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
        Return Me
    End Get
    End Property

#End Region

#Region "Navigation Properties" 


#End Region

    ''' <summary>
    ''' Returns a <see cref="System.String"/> that represents this instance.
    ''' </summary>
    ''' <returns>
    ''' A <see cref="System.String"/> that represents this instance.
    ''' </returns>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
