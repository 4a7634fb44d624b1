' Maps one access-right row that links the SC, UP and US identifiers, and exposes its stored text
' column as an AccessRight enum. AR and AccessRight both go through the AR_STR string, whose
' setter is protected. Reads convert the text to the enum with EdmFunctions, and writes store the
' enum's description. The audit fields (WHAT, TR_SEQ, EV_SEQ) travel with the row for history, and
' the WHAT setter locks once the Anything marker is stored.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
''' <summary>
''' HistoryTable names RndvScHs as the history type for this entity, and EnableHistory starts True.
''' </summary>
<HistoryTable(GetType(RndvScHs))>
Public Class RndvScAc

    Inherits BaseEntity
    Implements IAuditEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IAccessRightEntity
    ''' <summary>
    ''' Describes if this entity is enabled for history.
    ''' </summary>
    Public Property EnableHistory As Boolean = True _
    Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Gets the instance of the IAuditableEntity interface if the class implements this interface.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable _
      Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity implements IAuditable itself, so it hands back its own instance.
            Return Me
        End Get
    End Property

    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(1)> Public Property UP As Decimal Implements IAccessRightEntity.UP
    <EntityKey(1)> Public Property US As Decimal Implements IAccessRightEntity.US

    ''' <summary>
    ''' Raw stored text of the access right; AR and AccessRight convert to and from it.
    ''' </summary>
    Private _AR_STR As String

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
    ''' <summary>
    ''' Reads run AR_STR through EdmFunctions.ConvertAccessRight, and writes store
    ''' value.GetDescription. The column therefore holds the description text, not the enum's
    ''' number.
    ''' </summary>
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.Anything, later assignments are silently
            ' ignored, so that marker sticks. Any other current value is replaced.
            If Not mWHAT = Global.RnD.Common.Enums.What.Anything.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ, IAuditable.TR_SEQ
    Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ, IAuditable.EV_SEQ

    Public Overrides Function toString() As String
        ' Text formatting is delegated to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Gets or sets the parents.
    ''' </summary>
    ''' <value>The parents.</value>
    Public Overridable Property RndvSc As RndvSc


End Class
