' Holds one detailed history entry for a row of RndvWt. It stores the name of a changed column
' with its old and new values as strings, plus the TR_SEQ and EV_SEQ sequence numbers. It is keyed
' by WT and then VERSION.
Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

''' <summary>
'''  History detail table for 
'''Contains old value and new value of changed column for specific entry in RndvWt
''' </summary>
Public Class RndvWtHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region " Constructors "
#End Region

#Region " Properties "
    <EntityKey(1)>
    Public Property WT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are needed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    ''' <summary>
    ''' Old and new values are both strings, so a column of any type is held as text.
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
