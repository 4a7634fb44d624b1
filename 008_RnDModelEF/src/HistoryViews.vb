' Declares four entity classes with the same shape. Each inherits BaseEntity and marks its
' identifying columns with EntityKey attributes numbered from 1 in declaration order. Each also
' carries the five change fields of IExtendedAuditEntity: TR_SEQ, EV_SEQ, PROPERTY, OLD_VALUE and
' NEW_VALUE. The classes differ only in their key columns, from two to six, and none holds logic
' beyond properties and a delegated ToString.
Imports RnD.Model.EF.Attributes

#Region "RNDV_RT_HS_DETAILS"
Public Class RndvRtHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    ''' <summary>
    ''' The key is RT then VERSION; none of the audit fields carries an EntityKey attribute, so none
    ''' is part of the key.
    ''' </summary>
    <EntityKey(1)>
    Public Property RT() As Decimal
    <EntityKey(2)>
    Public Property VERSION() As Decimal
    Public Property TR_SEQ() As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are needed because Property is a Visual Basic keyword; without them this
    ''' declaration would not compile.
    ''' </summary>
    Public Property [PROPERTY]() As String Implements RnD.Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE() As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE() As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

    ''' <summary>
    ''' Text output is delegated to RnDConnection.GetStringFunction, so every class here formats
    ''' through one routine; changing the output means changing that function, not this override.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
#End Region

#Region "RNDV_RT_IP_AU_HS_DETAILS"
''' <summary>
''' Keeps the RT, VERSION key of the first class and appends IP, SEQ, AU and AUSEQ, giving key parts
''' 1 through 6.
''' </summary>
Public Class RndvRtIpAuHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RT() As Decimal
    <EntityKey(2)>
    Public Property VERSION() As Decimal
    <EntityKey(3)>
    Public Property IP() As Decimal
    <EntityKey(4)>
    Public Property SEQ() As Decimal
    <EntityKey(5)>
    Public Property AU() As Decimal
    <EntityKey(6)>
    Public Property AUSEQ() As Decimal
    ''' <summary>
    ''' Each audit member names its interface member in an explicit Implements clause, so a property
    ''' can be renamed only if the clause still points at the interface member.
    ''' </summary>
    Public Property TR_SEQ() As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY]() As String Implements RnD.Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE() As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE() As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
#End Region

#Region "RNDV_RT_IP_HS_DETAILS"
''' <summary>
''' Uses the key of the class above without AU and AUSEQ, so it has four key parts.
''' </summary>
Public Class RndvRtIpHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RT() As Decimal
    <EntityKey(2)>
    Public Property VERSION() As Decimal
    <EntityKey(3)>
    Public Property IP() As Decimal
    <EntityKey(4)>
    Public Property SEQ() As Decimal
    Public Property TR_SEQ() As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY]() As String Implements RnD.Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE() As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE() As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
#End Region

#Region "RNDV_RT_LO_HS_DETAILS"
''' <summary>
''' Unlike the other three classes, this key has no VERSION part; LO_TYPE and SEQUENCE take
''' positions 2 and 3 after RT.
''' </summary>
Public Class RndvRtLoHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RT() As Decimal
    <EntityKey(2)>
    Public Property LO_TYPE() As Decimal
    <EntityKey(3)>
    Public Property SEQUENCE() As Decimal
    Public Property TR_SEQ() As Decimal Implements RnD.Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements RnD.Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY]() As String Implements RnD.Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE() As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE() As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
#End Region
