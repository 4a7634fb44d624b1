' Describes one detail row of a change record: the name of a changed property, its old and new
' values as strings, and the TR_SEQ and EV_SEQ sequence numbers. Each row is identified by the
' four-part key PT, VERSION, AU, AUSEQ, and ToString leaves formatting to RnDConnection.
Imports System
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Public Class RndvPtAuHsDetails
	Inherits BaseEntity
    Implements IEntity,
    IExtendedAuditEntity

#Region "Primitive Properties"

    ''' <summary>
    ''' EntityKey ordinals 1 to 4 set the order of the composite key. TR_SEQ, EV_SEQ and the value
    ''' columns below are not part of it.
    ''' </summary>
    <EntityKey(1)>
    Public Property PT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property AU As Decimal

    <EntityKey(4)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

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
