' Auditable link entity that joins a versioned CP record to an AL record, keyed by CP, VERSION and
' AL, with navigation properties to RndvComp and RndvAl. Its HistoryTable and HistoryDetails
' attributes send history to RndvCompHs and RndvCompHsDetails. AuditableEntity returns the
' instance itself, and EnableHistory starts as True.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvCompHs))>
<HistoryDetails(GetType(RndvCompHsDetails))>
Public Class RndvCompAl
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    <Attributes.EntityKey(1)>
    Public Property CP As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property AL As Decimal
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' This is the same guard as in RndvCmRt. After WHAT equals the RndVmGetProjects
            ' description, any further set is dropped, so that marker cannot be replaced by a
            ' later assignment.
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
    Public Overridable Property RndvComp As RndvComp
    Public Overridable Property RndvAl As RndvAl
    Public Overloads Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
