' Entity for one row identified by a seven-part decimal key that ends in IP and IP_VERSION, linked
' to RndvPtHs through the HistoryTable attribute. The constructor turns EnableHistory on, and the
' WHAT setter stops a stored DV value from being overwritten. AuditableEntity returns the instance
' itself, so the IAuditable fields are read from this entity rather than from a separate object.
Imports System
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
<Attributes.HistoryTable(GetType(RndvPtHs))>
Public Class RndvPtCellIp
	Inherits BaseEntity

    Implements IEntity,
               IAuditable,
               IHasAuditableEntity

#Region "Constructors"

	Public Sub New()
	    ' Every new instance starts with history enabled, so a caller must set EnableHistory to
	    ' False to opt out.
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
    Public Property IP As Decimal

    <Attributes.EntityKey(7)> _
    Public Property IP_VERSION As Decimal

    ''' <summary>
    ''' Backing store for WHAT; writing it directly bypasses the DV guard in the setter.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
    Get
        Return mWHAT
    End Get
    Set(value As String)
        ' Once mWHAT holds the description of What.DV, the setter silently ignores later values.
        ' Setting another value, then DV, then a third leaves DV in place.
        If mWHAT <> Common.Enums.What.DV.GetDescription() Then
            mWHAT = value
        End If
    End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
        ' Returning Me makes this object its own auditable entity.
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
