' Defines entity classes whose key columns are marked with ordered EntityKey attributes; each
' class inherits BaseEntity, implements IEventRules and an IEntity interface, and formats itself
' through RnDConnection.GetStringFunction. Related rows are reached through Overridable navigation
' properties, and child collections start as empty HashSets. RndvEqDetails and RndvEqMr also
' implement IAuditable, name RndvEqHs as their history table and return themselves as their
' auditable entity. Their WHAT setter stops accepting new values once WHAT holds the CellReview
' description.
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Utils
Imports RnD.Common.Enums
Imports RnD.Common.History


Public Class RndvEnIiPs
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules, IEntity
    ''' <summary>
    ''' EN, IC, ICNODE and IINODE are key parts 1 to 4.
    ''' </summary>
    <EntityKey(1)>
    Public Property EN As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property IINODE As Decimal
    Public Property PR As Decimal
    Public Property PR_VERSION_ As Decimal
    ''' <summary>
    ''' PR_SEQ is key part 7, so ordinals 5 and 6 are skipped. PR and PR_VERSION_ carry no
    ''' EntityKey, so the marked key is EN, IC, ICNODE, IINODE and PR_SEQ.
    ''' </summary>
    <EntityKey(7)>
    Public Property PR_SEQ As Decimal
    Public Property SHORT_DESC As String
    Public Property UNIT As String
    Public Property FORMAT As String
    Public Property LOW_LIMIT As Nullable(Of Double)
    Public Property HIGH_LIMIT As Nullable(Of Double)
    Public Property LOW_SPEC As Nullable(Of Double)
    Public Property HIGH_SPEC As Nullable(Of Double)
    Public Property LOW_DEV As Nullable(Of Double)
    Public Property REL_LOW_DEV As String
    Public Property TARGET As Nullable(Of Double)
    Public Property HIGH_DEV As Nullable(Of Double)
    Public Property REL_HIGH_DEV As String
    Public Property ORDER_NUMBER As Nullable(Of Decimal)

    Public Overridable Property RndvEnIi As RndvEnIi
    Public Overridable Property RndvPr As RndvPr
    ''' <summary>
    ''' Starts as an empty HashSet, so items can be added to a new instance without first creating
    ''' the collection.
    ''' </summary>
    Public Overridable Property RndvEnIiPsAu As ICollection(Of RndvEnIiPsAu) = New HashSet(Of RndvEnIiPsAu)


    ''' <summary>
    ''' Uses the same formatter as every other class here, so any change to the text comes from
    ''' GetStringFunction, not from this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

Public Class RndvEqCat
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules, Common.IEntity
    <EntityKey(1)>
    Public Property CATEGORY As String
    Public Property DESCRIPTION As String
    Public Overridable Property RndvEq As ICollection(Of RndvEq) = New HashSet(Of RndvEq)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

Public Class RndvEqDc
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules, IEntity, Common.Interfaces.IEntityWithLastComment
    ''' <summary>
    ''' Four-part key: the equipment and its version, plus the linked DC and its version.
    ''' </summary>
    <EntityKey(1)>
    Public Property EQ As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property DC As Decimal
    <EntityKey(4)>
    Public Property DC_VERSION As Decimal
    ''' <summary>
    ''' Mapped directly to the IEntityWithLastComment member, so code that uses that interface reads
    ''' and writes this same value.
    ''' </summary>
    Public Property LAST_COMMENT As String Implements Common.Interfaces.IEntityWithLastComment.LAST_COMMENT
    Public Property ASSIGN_DATE As Nullable(Of DateTimeOffset)
    Public Property ASSIGNED_BY As Nullable(Of Decimal)
    Public Overridable Property RndvEq As RndvEq
    Public Overridable Property RndvDc As RndvDc

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' History for this class goes to RndvEqHs, which RndvEqMr also names.
''' </summary>
<HistoryTable(GetType(RndvEqHs))>
Public Class RndvEqDetails
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules, IEntity, IAuditable, RnD.Common.Interfaces.IHasAuditableEntity
    <EntityKey(1)>
    Public Property EQ As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property [PROPERTY] As String
    Public Property CHAR_NUM_VALUE As String
    Public Property DATE_VALUE As Nullable(Of DateTimeOffset)

    ''' <summary>
    ''' Backing store for WHAT. It is kept private so that writes from outside pass through the
    ''' guarded setter.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT equals the CellReview description, later writes are ignored. For example,
            ' setting CellReview and then any other value still leaves CellReview. Before that
            ' point, every assigned value is stored.
            If mWHAT <> RnD.Common.Enums.What.CellReview.GetDescription() Then
                mWHAT = value
            End If

        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default, so each new instance starts with it enabled until a caller sets it
    ''' to False.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the instance itself, so callers that go through IHasAuditableEntity see this
    ''' object's WHAT, TR_SEQ and EV_SEQ values.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvEq As RndvEq

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Shares the RndvEqHs history table with RndvEqDetails and also names RndvEqMrHsDetails as its
''' history details type.
''' </summary>
<HistoryTable(GetType(RndvEqHs))>
<HistoryDetails(GetType(RndvEqMrHsDetails))>
Public Class RndvEqMr
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules, IEntity, IAuditable, RnD.Common.Interfaces.IHasAuditableEntity
    <EntityKey(1)>
    Public Property EQ As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property CP As Decimal
    Public Property L_DETECTION_LIMIT As Nullable(Of Double)
    Public Property L_DETERM_LIMIT As Nullable(Of Double)
    Public Property H_DETERM_LIMIT As Nullable(Of Double)
    Public Property H_DETECTION_LIMIT As Nullable(Of Double)
    Public Property UNIT As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Same lock as in RndvEqDetails: after WHAT reaches the CellReview description, later
            ' assignments leave it unchanged.
            If mWHAT <> RnD.Common.Enums.What.CellReview.GetDescription() Then
                mWHAT = value
            End If

        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvEq As RndvEq
    Public Overridable Property RndvCp As RndvCp
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

Public Class RndvFmBomHeader
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules, IEntity
    ''' <summary>
    ''' RQ is the only key part, so LO, ALTERNATIVE and BOM_USAGE are plain columns and there is one
    ''' header per RQ.
    ''' </summary>
    <EntityKey(1)>
    Public Property RQ As Decimal
    Public Property LO As Decimal
    Public Property ALTERNATIVE As Decimal
    Public Property BOM_USAGE As Decimal
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
