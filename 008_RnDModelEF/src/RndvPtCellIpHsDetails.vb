' Holds one change-detail row for cell-level data keyed by PT, VERSION, PTROW, PTCOLUMN, SEQ and
' IP. Each row records a property name with its old and new values as strings, together with
' TR_SEQ and EV_SEQ.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Public Class RndvPtCellIpHsDetails
	Inherits BaseEntity
    Implements IEntity,
    IExtendedAuditEntity

#Region "Primitive Properties"

    <EntityKey(1)>
    Public Property PT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property PTROW As Decimal

    <EntityKey(4)>
    Public Property PTCOLUMN As Decimal

    <EntityKey(5)>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' The key stops at IP and, unlike RndvPtCellIp, has no IP_VERSION part, so this key cannot
    ''' tell IP versions apart.
    ''' </summary>
    <EntityKey(6)>
    Public Property IP As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE


    ''' <summary>
    ''' Returns a <see cref="System.String"/> that represents this instance.
    ''' </summary>
    ''' <returns>
    ''' A <see cref="System.String"/> that represents this instance.
    ''' </returns>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

End Class
