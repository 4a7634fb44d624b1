Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' Represents a relationship between a repetition of an experimental resource 
''' request (RndvRq) and a planning scenario (RndvPl). Defines how specific 
''' repetitions are organized within a particular planning context.
''' 
''' <para>In research experiments, the same set of experiments (RndvRq) often 
''' needs to be repeated under different conditions or with different 
''' configurations. This class establishes which specific repetition applies 
''' to which planning scenario, enabling flexible organization of the 
''' experimental workflow.</para>
'''
''' <example>
''' A polymer testing experiment may be repeated under standard conditions
''' (repetition #1) and accelerated aging conditions (repetition #2), both
''' linked to the same research project request but applied to different
''' planning scenarios.
''' </example>
''' </summary>
''' <remarks>
''' This entity supports the audit history tracking system through the 
''' HistoryTable attribute and IAuditable interface implementation.
''' </remarks>
<HistoryTable(GetType(RndvRqHs))>
Public Class RndvRqPl : Inherits BaseEntity : Implements IEventRules, IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Creates a new instance of the <see cref="RndvRqPl"/> class
    ''' and enables history tracking by default.
    ''' </summary>
    Public Sub New()
        ' History tracking is on for every instance built through this constructor, including
        ' rows Entity Framework materializes. Code that must skip the history table has to set
        ' EnableHistory to False after construction.
        EnableHistory = True
    End Sub

    ''' <summary>
    ''' Gets or sets the unique identifier of the experimental request repetition.
    ''' </summary>
    ''' <value>
    ''' Identifies a specific repetition of an experimental resource request in the RndvRq table.
    ''' Forms part of the composite primary key for this entity.
    ''' </value>
    <EntityKey(1)>
    Public Property RQ As Decimal

    ''' <summary>
    ''' Gets or sets the unique identifier of the planning scenario.
    ''' </summary>
    ''' <value>
    ''' Identifies a specific planning scenario in the RndvPl table.
    ''' Forms part of the composite primary key for this entity.
    ''' </value>
    <EntityKey(2)>
    Public Property PL As Decimal

    ''' <summary>
    ''' Gets or sets the sequence number for ordering or prioritizing this request-plan relationship.
    ''' </summary>
    ''' <value>
    ''' Used to establish a specific order when multiple repetitions are assigned to the same planning scenario.
    ''' </value>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' Internal backing store for the object type of this entity.
    ''' </summary>
    Private Property mWHAT As String

    ''' <summary>
    ''' Gets or sets the object type classification for this entity.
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
            ' The lock is one-way. Once the stored value equals the variant description, every
            ' later assignment is dropped silently with no error, including Nothing or the
            ' same text. Assigning the variant description itself is accepted and then freezes
            ' WHAT for the life of the object. The description is recomputed on each
            ' assignment.
            If mWHAT <> RnD.Common.Enums.What.vARIANT.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the description associated with the object type.
    ''' </summary>
    ''' <value>
    ''' Provides a textual description of this entity's object type.
    ''' </value>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' Gets or sets the transaction sequence number.
    ''' </summary>
    ''' <value>
    ''' Identifies the transaction in which this entity was created or modified.
    ''' </value>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    ''' <summary>
    ''' Gets or sets the event sequence number.
    ''' </summary>
    ''' <value>
    ''' Refers to a specific event in the events log table, enabling tracking of changes.
    ''' </value>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Gets or sets a flag indicating whether history tracking is enabled for this entity.
    ''' </summary>
    ''' <value>
    ''' When set to <c>True</c>, changes to this entity will be tracked in its history table.
    ''' Defaults to <c>True</c>.
    ''' </value>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Gets this object as an IAuditable implementation to provide
    ''' access to audit history functionality.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity serves as its own audit record. History code reads TR_SEQ, EV_SEQ and
            ' WHAT from this same instance, so any change made through AuditableEntity changes
            ' this entity.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the associated experimental resource request repetition.
    ''' </summary>
    ''' <value>
    ''' Represents a specific repetition of an experimental resource request to be organized
    ''' in this particular planning scenario.
    ''' </value>
    Public Overridable Property RndvRq As RndvRq

    ''' <summary>
    ''' Gets or sets the associated planning scenario.
    ''' </summary>
    ''' <value>
    ''' Defines the planning context in which the referenced request repetition will be organized.
    ''' </value>
    Public Overridable Property RndvPl As RndvPl

    ''' <summary>
    ''' Returns a string that represents this relationship entity, including its key
    ''' values and related planning scenario.
    ''' </summary>
    ''' <returns>A string representation of this entity.</returns>
    Public Overrides Function ToString() As String
        ' The format is owned by the shared RnDConnection.GetStringFunction, which receives
        ' the whole entity. Changing it there affects every entity that passes itself the same
        ' way.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
