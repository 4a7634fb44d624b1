' Represents one PP record at a given VERSION, scoped by a context number and five context keys,
' carrying user and access-right fields plus the audit fields that IAuditable requires. Its
' history rows are of type RndvPpHs. The access right is kept as text in AR_STR. AR and
' AccessRight convert between that text and the AccessRight enum, so all three always show the
' same value. WHAT keeps the CHANGEACCESSCONTROL marker once it is set, and AuditableEntity hands
' out the entity itself.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums.EdmFunctions

''' <summary>
''' The HistoryTable attribute names RndvPpHs as the history type; that type is keyed by the same PP
''' and VERSION pair.
''' </summary>
<HistoryTable(GetType(RndvPpHs))>
Public Class RndvPpAc
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements RnD.Common.Interfaces.IHasAuditableEntity
    Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext
    Implements RnD.Common.Interfaces.IAccessRightEntity
    Public Sub New()
        ' New instances are historized by default; a caller must set EnableHistory to False
        ' afterwards to exclude one.
        EnableHistory = True
    End Sub

#Region "Attributes"

    <EntityKey(1)>
    Public Property PP As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property CONTEXT As Decimal Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT

    Public Property CONTEXT_KEY1 As String Implements IHasContextKeys.CONTEXT_KEY1

    Public Property CONTEXT_KEY2 As String Implements IHasContextKeys.CONTEXT_KEY2

    Public Property CONTEXT_KEY3 As String Implements IHasContextKeys.CONTEXT_KEY3

    Public Property CONTEXT_KEY4 As String Implements IHasContextKeys.CONTEXT_KEY4

    Public Property CONTEXT_KEY5 As String Implements IHasContextKeys.CONTEXT_KEY5

    Public Property UP As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.UP

    Public Property US As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.US

    Private _AR_STR As String
    ''' <summary>
    ''' Only the stored text form of the access right lives here; the setter is Protected, so
    ''' outside code changes it through AR or AccessRight.
    ''' </summary>
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ' The AR column as the access right; AccessRight reads and writes it.
    Public Property AR As AccessRight
        Get
            Return AccessRight
        End Get
        Set(value As AccessRight)
            AccessRight = value
        End Set
    End Property
    Public Property AccessRight As AccessRight Implements RnD.Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            ' The enum is converted from AR_STR on every read and not cached, so a change to
            ' AR_STR shows at once.
            Return ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            ' The enum's description text is what gets stored; reading it back passes that text
            ' through ConvertAccessRight.
            AR_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the CHANGEACCESSCONTROL description, every later assignment is
            ' silently ignored, and this property cannot clear it again.
            If mWHAT <> RnD.Common.Enums.What.CHANGEACCESSCONTROL.GetDescription Then mWHAT = value
        End Set
    End Property
    
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' This field indicates wether an Entity is historized or not. 
    ''' </summary>
    ''' <remarks>Normaly, it is always <c>true</c>.
    ''' When there are subcollections and newly created Entities in that Collection, this value should be <c>false</c> for those Entities
    ''' </remarks>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity implements IAuditable itself, so it is its own auditable entity.
            Return Me
        End Get
    End Property

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
