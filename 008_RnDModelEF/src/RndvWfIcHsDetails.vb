' Maps an IExtendedAuditEntity entry, a property name with old and new text values, under the key
' WF, IC, ICNODE. TR_SEQ and EV_SEQ are the fields it shares with RndvWfIcHs.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvWfIcHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region " Function Key Mapping "

    <EntityKey(1)>
    Public Property WF As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal

#End Region

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    ''' <summary>
    ''' Bracketed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE


    Public Overrides Function ToString() As String
        ' Formatting is delegated to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
