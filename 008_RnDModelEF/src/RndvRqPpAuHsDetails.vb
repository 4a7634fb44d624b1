' Represents one audit-history entry whose ten-field composite key mixes Decimal and String parts.
' Its audit members record two sequence numbers and one property's name with old and new text.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvRqPpAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Properties"
    <EntityKey(1)> Public Property RQ As Decimal
    <EntityKey(2)> Public Property PP As Decimal
    <EntityKey(3)> Public Property CONTEXT As Decimal
    ''' <summary>
    ''' CONTEXT_KEY1 through CONTEXT_KEY5 are String keys, so unlike the Decimal fields they can be
    ''' Nothing, and each still takes a key position from 4 to 8.
    ''' </summary>
    <EntityKey(4)> Public Property CONTEXT_KEY1 As String
    <EntityKey(5)> Public Property CONTEXT_KEY2 As String
    <EntityKey(6)> Public Property CONTEXT_KEY3 As String
    <EntityKey(7)> Public Property CONTEXT_KEY4 As String
    <EntityKey(8)> Public Property CONTEXT_KEY5 As String
    <EntityKey(9)> Public Property AU As Decimal
    ''' <summary>
    ''' AU and AUSEQ close the key at positions 9 and 10.
    ''' </summary>
    <EntityKey(10)> Public Property AUSEQ As Decimal
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
#End Region

    ''' <summary>
    ''' The text is produced by RnDConnection.GetStringFunction, not assembled from these fields
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
