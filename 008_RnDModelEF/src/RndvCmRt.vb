' Auditable link entity that pairs a CM record with a versioned RT record and stores a validity
' length in days and a REPLAN value. Its HistoryTable and HistoryDetails attributes point history
' at RndvCmHs and RndvCmRtHsDetails. AuditableEntity returns the instance itself, so code working
' through IHasAuditableEntity reaches these audit fields directly. EnableHistory starts as True.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvCmHs))>
<HistoryDetails(GetType(RndvCmRtHsDetails))>
Public Class RndvCmRt
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    <Attributes.EntityKey(1)>
    Public Property CM As Decimal
    <Attributes.EntityKey(2)>
    Public Property RT As Decimal
    <Attributes.EntityKey(3)>
    Public Property RT_VERSION As Decimal
    Public Property VALID_IN_DAYS As Decimal
    Public Property REPLAN As Decimal
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.RndVmGetProjects, it is frozen and later
            ' assignments are ignored. For example, after WHAT is set to that description, a later
            ' WHAT = "Update" leaves it unchanged; any other current value is simply replaced.
            If Not mWHAT = EnumExtensions.GetDescription(Common.Enums.What.RndVmGetProjects) Then
                mWHAT = value
            End If

        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvCm As RndvCm
    Public Overloads Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
