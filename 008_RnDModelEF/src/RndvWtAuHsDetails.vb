' Holds one detailed history entry for a row of RndvWtAu. It stores the name of a changed column
' with its old and new values as text, plus the TR_SEQ and EV_SEQ sequence numbers. Its four-part
' key is WT, VERSION, AU and AUSEQ.
Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

''' <summary>
'''  History detail table for 
'''Contains old value and new value of changed column for specific entry in RndvWtAu
''' </summary>
Public Class RndvWtAuHsDetails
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
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' PROPERTY is bracketed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE
#End Region

#Region " Tables Properties "

#End Region

    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction, as in the other history types
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
