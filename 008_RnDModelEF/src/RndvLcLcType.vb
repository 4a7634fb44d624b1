' Joins an LC version to an LC type through a three-part key. Its attributes send history to
' RndvLcHs and field changes to RndvLcLcTypeHsDetails. The entity reports itself as its own
' auditable entity and exposes the related type and LC for navigation.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums

<HistoryTable(GetType(RndvLcHs))>
<HistoryDetails(GetType(RndvLcLcTypeHsDetails))>
Public Class RndvLcLcType
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity

    <EntityKey(1)>
    Public Property LC As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property LCTYPE As Decimal

    Public Property WHAT As String Implements IAuditable.What
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the stored value equals the description of What.RnDv_LC_LC_TYPE, later
            ' assignments are ignored. For example, after that description is set, assigning "X"
            ' leaves it unchanged.
            If mWHAT <> RnD.Common.Enums.What.RnDv_LC_LC_TYPE.GetDescription Then mWHAT = value
        End Set
    End Property
    Private Property mWHAT As String

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Defaults to True, so history is recorded unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvLcType As RndvLcType

    Public Overridable Property RndvLc As RndvLc

#Region " Methods "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class
