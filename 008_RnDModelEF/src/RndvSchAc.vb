' Entity holding an access-right row for one SCH key, tied to a user or profile through UP and US.
' It is auditable, and its history type is declared as RndvSchHs by the HistoryTable attribute.
' The rights level is kept in AR_STR as text, while callers read and write it as the AccessRight
' enum. IHasAuditableEntity hands back the entity itself, so the audit code works directly on this
' object.
Imports RnD.Common.Enums

<Model.EF.Attributes.HistoryTable(GetType(RndvSchHs))>
Partial Public Class RndvSchAc
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IAuditable
    Implements RnD.Common.Interfaces.IHasAuditableEntity
    Implements RnD.Common.Interfaces.IAccessRightEntity

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    <Model.EF.Attributes.EntityKey(1)>
    Public Property SCH As Decimal
    Public Property UP As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.UP
    Public Property US As Decimal Implements RnD.Common.Interfaces.IAccessRightEntity.US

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
    ''' <summary>
    ''' The setter stores value.GetDescription in AR_STR. The getter turns that text back into the
    ''' enum through EdmFunctions.ConvertAccessRight. Because the AR_STR setter is protected,
    ''' outside code has to change the right through this property.
    ''' </summary>
    Public Property AccessRight As Common.Enums.AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As Common.Enums.AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Backing store of WHAT; code holding this entity as IAuditable goes through the check in the
    ''' public WHAT setter.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The assignment is skipped while the stored value equals the description of
            ' What.empty. Once mWHAT holds that value, every later set through this property is
            ' ignored, and WHAT keeps returning it.
            If mWHAT <> Common.Enums.What.empty.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History recording starts switched on for every new instance. Callers must set it to False
    ''' themselves to opt out.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements RnD.Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own auditable object. There is no wrapper or separate audit state.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Navigation to the parent RndvSch row that this access entry belongs to.
    ''' </summary>
    Public Overridable Property RndvSch As Model.EF.RndvSch

End Class
