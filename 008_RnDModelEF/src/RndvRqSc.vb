Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.ExtensionProperty
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' Represents a relationship between an experimental resource request (RndvRq) and a research sample (RndvSc).
''' Defines which samples are associated with specific experimental requests.
''' 
''' <para>In research experiments, a single request may involve multiple samples,
''' and the same sample may be used in different requests. This class establishes
''' which samples are used in which requests.</para>
''' 
''' <example>
''' A polymer testing request may involve several industrial parts, and another 
''' project request may use the same parts.
''' </example>
''' </summary>
''' <remarks>
''' This entity supports the audit history tracking system through the 
''' HistoryTable and HistoryDetails attributes and implements the IAuditable interface.
''' </remarks>
<Attributes.ObjectType(RnD.Common.Enums.ObjectType.Request, 45)>
<HistoryTable(GetType(RndvRqHs))>
<HistoryDetails(GetType(RndvRqScHsDetails))>
Public Class RndvRqSc
    Inherits BaseEntity
    Implements IEventRules, IEntity, IAuditable, IHasAuditableEntity
    ''' <summary>
    ''' Creates a new instance of the RndvRqSc entity and enables history tracking by default.
    ''' </summary>
    Public Sub New()
        ' History defaults to on for new and loaded instances. The ObjectType attribute marks
        ' this link as joining a Request to a Sample. It records into RndvRqHs with
        ' RndvRqScHsDetails, the same history table as the other request links. Only RQ and SC
        ' form the key; SEQ does not, so a request can hold a given sample in one row only.
        EnableHistory = True
    End Sub
    ''' <summary>
    ''' Gets or sets the unique identifier of the experimental request.
    ''' </summary>
    ''' <value>Identifies the specific experiment or research request.</value>
    <EntityKey(1)> Public Property RQ As Decimal
    ''' <summary>
    ''' Gets or sets the unique identifier of the research sample.
    ''' </summary>
    ''' <value>Identifies the specific sample being used in the experiment.</value>
    <EntityKey(2)> Public Property SC As Decimal
    ''' <summary>
    ''' Gets or sets the sequence number of this request-sample relationship.
    ''' </summary>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' Internal backing store for the object type of this relationship.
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
            ' Once WHAT holds the variant description it stays fixed, and later values are
            ' discarded silently. The check reads the backing store before writing, so the
            ' first assignment of the variant text still succeeds.
            If mWHAT <> RnD.Common.Enums.What.vARIANT.GetDescription() Then
                mWHAT = value
            End If

        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the description associated with the object type.
    ''' </summary>
    ''' <value>Provides a textual description of the object.</value>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    ''' <summary>
    ''' Gets or sets the transaction sequence number.
    ''' </summary>
    ''' <value>Identifies the transaction in which this entity was created or modified.</value>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    ''' <summary>
    ''' Gets or sets the event sequence number.
    ''' </summary>
    ''' <value>Refers to a specific event in the events log table.</value>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Indicates whether history tracking is enabled for this entity.
    ''' </summary>
    ''' <value>When True, changes to this entity will be tracked in the history table.</value>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Gets the auditable entity implementation.
    ''' </summary>
    ''' <value>Returns this object as an IAuditable implementation.</value>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns Me, so audit code works on this entity directly.
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the associated experimental request.
    ''' </summary>
    ''' <value>Represents the specific research experiment or request.</value>
    Public Overridable Property RndvRq As RndvRq
    ''' <summary>
    ''' Gets or sets the associated research sample.
    ''' </summary>
    ''' <value>Represents the specific material or object being tested in the experiment.</value>
    Public Overridable Property RndvSc As RndvSc

    ''' <summary>
    ''' Returns a string that represents this relationship entity, including its key
    ''' values and details about the associated request and sample.
    ''' <returns>A string representation of this entity.</returns>
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
