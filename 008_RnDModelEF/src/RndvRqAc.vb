' Entity class for an access-right row keyed on RQ, holding UP, US and the right itself, plus
' audit fields and a navigation to RndvRq. The right is stored as text in AR_STR and exposed as
' the AccessRight enum, converted in both directions on each access. WHAT latches: once it holds
' the access-changed description, later writes are dropped.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces


''' <summary>
''' Links this type to RndvRqHs as its history table.
''' </summary>
<Model.EF.Attributes.HistoryTable(GetType(RndvRqHs))>
Public Class RndvRqAc
    Inherits BaseEntity
    Implements IEntity
    Implements IAccessRightEntity
    Implements IHasAuditableEntity


#Region " Methods "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

#Region " Properties "

    <Model.EF.Attributes.EntityKey(1)> Public Property RQ As Decimal

    Public Property UP As Decimal Implements IAccessRightEntity.UP

    Public Property US As Decimal Implements IAccessRightEntity.US

    Private _AR_STR As String

    ''' <summary>
    ''' Only this class or subclasses can set it, and outside code goes through AccessRight instead.
    ''' </summary>
    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            ' The enum is converted on every read rather than cached, so a change to AR_STR shows
            ' up at once.
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String
        Get
            Return mWHAT
        End Get
        Set
            ' While mWHAT differs from the RndvRq_AccessChanged description, each assignment goes
            ' through. Once it holds that text, later assignments are ignored. For example,
            ' setting WHAT to the access-changed text and then to another value still leaves the
            ' access-changed text.
            If mWHAT <> RnD.Common.Enums.What.RndvRq_AccessChanged.GetDescription Then
                mWHAT = Value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String

    Public Property TR_SEQ As Decimal

    Public Property EV_SEQ As Decimal

    ''' <summary>
    ''' Every new instance starts with history enabled.
    ''' </summary>
    Public Property EnableHistory As Boolean = True

    ''' <summary>
    ''' Returns the entity itself.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region " Navigation "

    Public Overridable Property RndvRq As RndvRq

#End Region

End Class
