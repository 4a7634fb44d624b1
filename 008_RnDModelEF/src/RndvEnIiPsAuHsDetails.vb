' Holds one attribute-change row with a longer key than RndvEnIiHsDetails: the same EN, IC, ICNODE
' and IINODE, followed by PR_SEQ, AU and AUSEQ at key positions 5 to 7. The audit values come
' through IExtendedAuditEntity, with old and new values kept as text.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvEnIiPsAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    ' Constructor

    Public Sub New()

    End Sub

    ' Properties

    <EntityKey(1)>
    Public Property EN As Decimal


    ''' <summary>
    ''' IC through AUSEQ carry EntityKey attributes, so together with EN they form the declared key.
    ''' </summary>
    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

    <EntityKey(4)>
    Public Property IINODE As Decimal

    <EntityKey(5)>
    Public Property PR_SEQ As Decimal

    <EntityKey(6)>
    Public Property AU As Decimal

    <EntityKey(7)>
    Public Property AUSEQ As Decimal

    ''' <summary>
    ''' TR_SEQ and EV_SEQ have no EntityKey attribute, so they are not part of the declared key.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE


    ' Methods

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
