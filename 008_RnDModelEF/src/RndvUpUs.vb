' Models one entity keyed by UP, VERSION and US, with SEQ as a plain value outside the key. It
' audits itself like RndvUpFa and shares the same RndvUpHs and RndvUpHsDetails history types.
' AuditableEntity returns the instance.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvUpHs))> _
<HistoryDetails(GetType(RndvUpHsDetails))> _
    Public Class RndvUpUs
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    <EntityKey(1)> _
    Public Property UP() As Decimal
    <EntityKey(2)> _
    Public Property VERSION() As Decimal
    <EntityKey(3)> _
    Public Property US() As Decimal
    Public Property SEQ() As Decimal

    Private Property mWHAT() As String
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(ByVal value As String)
            ' After mWHAT is set to the Keep description, further assignments are dropped, so no
            ' later set can replace it.
            If (Me.mWHAT <> RnD.Common.Enums.What.Keep.GetDescription()) Then
                Me.mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default for each new instance.
    ''' </summary>
    Public Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return Me.GetStringFunction()
    End Function
End Class
