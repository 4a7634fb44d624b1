' Entity identified by RT and VERSION, holding the UP and US values and an access right, and
' carrying the auditable fields. Its HistoryTable attribute points to RndvRtHs as its history
' type. The access right is kept as text in AR_STR, and AccessRight converts between that text and
' the AccessRight enum. WHAT becomes fixed once it holds the UpsertAuItem marker.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvRtHs))>
Public Class RndvRtAc
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity, IAccessRightEntity
    <EntityKey(1)>
    Public Property RT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US

    Private _AR_STR As String
    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' AccessRight has no storage of its own. Reading converts the stored AR_STR text through
    ''' EdmFunctions.ConvertAccessRight. Writing stores the enum's description text, so the two
    ''' views cannot drift apart.
    ''' </summary>
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set
            AR_STR = Value.GetDescription
        End Set
    End Property

#Region "auditable fields"
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set
            ' Once WHAT holds the UpsertAuItem description, later assignments are silently
            ' ignored, so that marker survives. While it holds anything else, the new value is
            ' taken.
            If mWHAT <> Global.RnD.Common.Enums.What.UpsertAuItem.GetDescription Then
                mWHAT = Value
            End If
        End Set
    End Property


    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the entity itself, because it implements IAuditable directly.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get

    End Property
#End Region


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
