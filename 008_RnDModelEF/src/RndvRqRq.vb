Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.ExtensionProperty
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' Represents a hierarchical relationship between experimental resource requests 
''' (RndvRq), with support for repeated requests and audit history tracking.
''' 
''' <para>In research experiments, this entity creates hierarchical relationships 
''' between different experimental requests, where a child request can be
''' a repetition of a parent request. This enables structured experimental
''' planning with parent-child relationships while maintaining a history of
''' changes to these relationships.</para>
''' 
''' <example>
''' A polymer material testing request may include repeated tests under different
''' conditions, such as standard temperature conditions and elevated temperature
''' conditions. These repeated tests are linked to the master request.
''' </example>
''' </summary>
''' <remarks>
''' This entity supports audit history through the <see cref="HistoryTable"/> 
''' and <see cref="HistoryDetails"/> attributes and implements the <see cref="IAuditable"/> 
''' interface to track changes over time.
''' </remarks>
<HistoryTable(GetType(RndvRqHs))>
<HistoryDetails(GetType(RndvRqRqHsDetails))>
Public Class RndvRqRq : Inherits BaseEntity : Implements IEventRules, IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Creates a new instance of the <see cref="RndvRqRq"/> class
    ''' and enables history tracking by default.
    ''' </summary>
    Public Sub New()
        ' History is on by default, as in RndvRqPl and RndvRqSc. This entity writes to the
        ' same RndvRqHs history table but with its own RndvRqRqHsDetails details type. Unlike
        ' those two, SEQ is part of the key here, so the same parent and child pair can appear
        ' in several rows that differ only by sequence number.
        EnableHistory = True
    End Sub

    ''' <summary>
    ''' Gets or sets the identifier of the master experimental request in this relationship.
    ''' </summary>
    ''' <value>
    ''' References the master or original research request in this hierarchical 
    ''' relationship between experimental requests.
    ''' Forms part of the composite primary key for this entity.
    ''' </value>
    ''' <remarks>
    ''' May include the main experimental request to which repeated requests are linked.
    ''' </remarks>
    <EntityKey(1)> Public Property RQ As Decimal

    ''' <summary>
    ''' Gets or sets the identifier of the child experimental request in this relationship.
    ''' </summary>
    ''' <value>
    ''' References the child or repeated research request in this hierarchical 
    ''' relationship. This defines which request is related to the master request.
    ''' Forms part of the composite primary key for this entity.
    ''' </value>
    <EntityKey(2)> Public Property RQ_CHILD As Decimal

    ''' <summary>
    ''' Gets or sets the sequence number that determines the order of this request relationship.
    ''' </summary>
    ''' <value>
    ''' Usually used when multiple repeated requests are linked to the same master request.
    ''' Ensures a specific order or prioritization among related requests.
    ''' Forms part of the composite primary key for this entity.
    ''' </value>
    <EntityKey(3)> Public Property SEQ As Decimal

    ''' <summary>
    ''' Internal backing store for the object type of this relationship.
    ''' </summary>
    Private Property mWHAT As String


    ''' <summary>
    ''' Gets or sets the object type classification for this relationship entity.
    ''' </summary>
    ''' <value>
    ''' Once the stored value equals the description of What.vARIANT,
    ''' further assignments are ignored.
    ''' </value>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' This is the same one-way lock as the other auditable links. After the variant
            ' description is stored, assignments are ignored without an error, so a caller
            ' cannot tell whether its value was kept. Read WHAT back if that matters.
            If mWHAT <> RnD.Common.Enums.What.vARIANT.GetDescription() Then
                mWHAT = value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the description associated with the object type.
    ''' </summary>
    ''' <value>
    ''' Provides a textual description of this relationship.
    ''' </value>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' Gets or sets the transaction sequence number.
    ''' </summary>
    ''' <value>
    ''' Identifies the transaction in which this relationship entity was created or modified.
    ''' </value>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    ''' <summary>
    ''' Gets or sets the event sequence number.
    ''' </summary>
    ''' <value>
    ''' Refers to a specific event in the events log table, enabling tracking of
    ''' changes and creation of the relationship.
    ''' </value>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Gets or sets a flag indicating whether history tracking is enabled for this entity.
    ''' </summary>
    ''' <value>
    ''' When set to <c>True</c>, changes to this relationship will be tracked in its
    ''' history table. Defaults to <c>True</c>.
    ''' </value>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Gets this object as an IAuditable implementation to provide
    ''' access to audit history functionality.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns this instance itself, so audit code and this entity always see the same
            ' TR_SEQ and EV_SEQ values.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the master experimental request in this hierarchical relationship.
    ''' </summary>
    ''' <value>
    ''' Represents the original or parent research request.
    ''' </value>
    Public Overridable Property Request As RndvRq

    ''' <summary>
    ''' Gets or sets the child experimental request in this hierarchical relationship.
    ''' </summary>
    ''' <value>
    ''' Represents the repeated, derived, or child research request.
    ''' </value>
    Public Overridable Property ChildRequest As RndvRq


    ''' <summary>
    ''' Returns a string that represents this relationship entity, including its key
    ''' values and details about the associated requests.
    ''' </summary>
    ''' <returns>A string representation of this entity.</returns>
    Public Overrides Function ToString() As String
        ' Formatting is delegated to RnDConnection.GetStringFunction, which receives the whole
        ' entity, including both the Request and ChildRequest navigation properties.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
