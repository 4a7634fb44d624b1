' Holds one detailed history entry for a row of RndvWtIpAu. It stores the name of a changed column
' with its old and new values as text, plus the TR_SEQ and EV_SEQ sequence numbers. Its six-part
' key runs WT, VERSION, IP, SEQ, AU and AUSEQ.
Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

''' <summary>
'''  History detail table for 
'''Contains old value and new value of changed column for specific entry in RndvWtIpAu
''' </summary>
Public Class RndvWtIpAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region " Constructors "
#End Region

#Region " Properties "
    <EntityKey(1)>
    Public Property WT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property IP As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal

    <EntityKey(5)>
    Public Property AU As Decimal
    <EntityKey(6)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are needed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    ''' <summary>
    ''' Old and new values are strings, so a column of any type is stored as text.
    ''' </summary>
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE
#End Region

#Region " Tables Properties "

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
