' Entity Framework entity classes that share the BaseEntity base, with EntityKey attributes giving
' the order of each composite key. RndvWpAc, RndvWpContent and RndvWsAc set EnableHistory in their
' constructors and name their history type through HistoryTable. RndvWpHs, RndvWpHsDetails and
' RndvWpAuHsDetails are the record shapes for that history, linked by TR_SEQ and EV_SEQ. The two
' access-right classes keep the right as a string and convert it to and from the AccessRight enum
' on every access. Every class delegates ToString to RnDConnection.GetStringFunction.
Imports RnD.Common.Enums,System.ComponentModel.DataAnnotations,System.ComponentModel.DataAnnotations.Schema,
                                System.Data.Entity,System.Data.Entity.Spatial,
                                System.Linq.Expressions, System.Collections.Generic,
                                System.Linq,System.Collections.ObjectModel,RnD.Common,RnD.Common.History, RnD.Model.EF.Attributes,RnD.Model.EF.Enums

''' <summary>
''' HistoryTable points this entity at RndvWpHs as the type that holds its history records.
''' </summary>
<HistoryTable(GetType(RndvWpHs))>
Public Class RndvWpAc
    Inherits BaseEntity
    Implements IEntity,
               IAuditable,
               Common.Interfaces.IHasAuditableEntity,
               Common.Interfaces.IAccessRightEntity

    ''' <summary>
    ''' AR_STR is the only storage for the access right. AccessRight has no field of its own and
    ''' reads and writes through this.
    ''' </summary>
    Private _AR_STR As String

    Public Sub New()
        ' Every new instance starts with history enabled, so a caller that wants no history must
        ' clear EnableHistory after construction.
        Me.EnableHistory = True
    End Sub
    <EntityKey(1)>
    Public Property WP As Decimal


    Public Property UP As Decimal Implements Common.Interfaces.IAccessRightEntity.UP

    Public Property US As Decimal Implements Common.Interfaces.IAccessRightEntity.US

    ''' <summary>
    ''' The setter is Protected, so outside code can change the value only through AccessRight.
    ''' Obsolete makes any direct use raise a compiler warning.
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

    Public Property AccessRight As AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            ' The getter converts the string again on each read rather than caching it. A round
            ' trip works only if ConvertAccessRight accepts the text that GetDescription produces
            ' in the setter below.
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Set(value As String)
            ' Once mWHAT holds the RedoCrudOperation description, later assignments are silently
            ' dropped. For example, setting WHAT to that description and then to another value
            ' leaves the redo description in place for the rest of the instance's life.
            If Me.mWHAT <> Common.Enums.What.RedoCrudOperation.GetDescription() Then mWHAT = value
        End Set
        Get
            Return mWHAT
        End Get
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returns the entity itself, so code that goes through IHasAuditableEntity reads and
            ' writes the audit fields on this same object.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable lets Entity Framework proxies override the navigation property, for example to
    ''' load it lazily.
    ''' </summary>
    Public Overridable Property RndvWp As RndvWp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Holds one changed property per row, with its old and new values as strings. The row is keyed by
''' WP, AU and AUSEQ, and TR_SEQ and EV_SEQ tie it to the same sequence numbers carried by the
''' auditable entities.
''' </summary>
Public Class RndvWpAuHsDetails
    Inherits BaseEntity
    Implements IEntity,
               IExtendedAuditEntity

    <EntityKey(1)>
    Public Property WP As Decimal

    <EntityKey(2)>
    Public Property AU As Decimal

    <EntityKey(3)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

<HistoryTable(GetType(RndvWpHs))>
Public Class RndvWpContent
    Inherits BaseEntity
    Implements IEntity,
               IAuditable,
               Common.Interfaces.IHasAuditableEntity

    Public Sub New()
        Me.EnableHistory = True
    End Sub
    <EntityKey(1)>
    Public Property WP As Decimal


    ''' <summary>
    ''' With WP, OBJECT_TYPE and UNIQUE_ID together as the key, one WP can hold several rows that
    ''' differ by type or id, but not two with the same type and id.
    ''' </summary>
    <EntityKey(2)>
    Public Property OBJECT_TYPE As String


    <EntityKey(3)>
    Public Property UNIQUE_ID As Decimal


    ''' <summary>
    ''' SEQ is nullable, so a content row may have no sequence value at all.
    ''' </summary>
    Public Property SEQ As Nullable(Of Decimal)

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Set(value As String)
            ' The same sticky rule as in RndvWpAc applies here: after the RedoCrudOperation
            ' description is stored, WHAT ignores any further value.
            If Me.mWHAT <> Common.Enums.What.RedoCrudOperation.GetDescription() Then mWHAT = value
        End Set
        Get
            Return mWHAT
        End Get
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvWp As RndvWp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' The history record for the WP entities. It stores who made a change, the WHAT code and its
''' description, why it was made and free-text details, plus TR_SEQ and EV_SEQ to match the
''' auditable rows.
''' </summary>
Public Class RndvWpHs
    Inherits BaseEntity
    Implements IEntity,
               IStandardAuditEntity

    <EntityKey(1)>
    Public Property WP As Decimal


    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' DateTimeOffset keeps the offset together with the time, so log times taken from different
    ''' offsets can still be compared.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Has the same per-property shape as RndvWpAuHsDetails, but its key is WP alone.
''' </summary>
Public Class RndvWpHsDetails
    Inherits BaseEntity
    Implements IEntity,
               IExtendedAuditEntity

    <EntityKey(1)>
    Public Property WP As Decimal


    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Follows the RndvWpAc pattern, keyed by WS instead of WP, and records its history in RndvWsHs.
''' </summary>
<HistoryTable(GetType(RndvWsHs))>
Public Class RndvWsAc
    Inherits BaseEntity
    Implements IEntity,
               IAuditable,
               Common.Interfaces.IHasAuditableEntity,
               Common.Interfaces.IAccessRightEntity

    Private _AR_STR As String

    Public Sub New()
        Me.EnableHistory = True
    End Sub
    <EntityKey(1)>
    Public Property WS As Decimal


    Public Property UP As Decimal Implements Common.Interfaces.IAccessRightEntity.UP

    Public Property US As Decimal Implements Common.Interfaces.IAccessRightEntity.US

    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    Public Property AccessRight As AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            ' Uses the same string-to-enum conversion as RndvWpAc, so both classes hold access
            ' rights in one text form.
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Set(value As String)
            ' Once the redo description is stored, later values are ignored, as in the other
            ' auditable classes.
            If Me.mWHAT <> Common.Enums.What.RedoCrudOperation.GetDescription() Then mWHAT = value
        End Set
        Get
            Return mWHAT
        End Get
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvWs As RndvWs

    Public Overrides Function ToString() As String
        ' Formatting is left to the shared function, so every entity here gets its text form from
        ' one place.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
