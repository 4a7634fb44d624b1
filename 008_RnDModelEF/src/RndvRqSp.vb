Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes


''' <summary>
''' Entity representing the association between Research Development Projects (RQ), 
''' Specification Processes (SP), and their different versions.
''' </summary>
''' <remarks>
''' This entity serves as a bridge table in a Many-to-Many relationship between RQ and SP,
''' allowing tracking of which SP versions are associated with specific RQs.
''' </remarks>
Public Class RndvRqSp : Inherits BaseEntity : Implements IEventRules, IEntity
    ''' <summary>
    ''' Gets or sets the Research Development Project identifier.
    ''' This property is auto-implemented to interface with a database column in RNDVRQSP table.
    ''' </summary>
    ''' <value>
    ''' Represents the unique identifier linking to the RQ (Research Development Project) table.
    ''' This value is part of the composite primary key of the RNDVRQSP table.
    ''' </value>
    <EntityKey(1)> Public Property RQ As Decimal

    ''' <summary>
    ''' Gets or sets the Specification Process identifier.
    ''' This property is auto-implemented to interface with a database column in RNDVRQSP table.
    ''' </summary>
    ''' <value>
    ''' Represents the unique identifier linking to the SP (Specification Process) table.
    ''' This value is part of the composite primary key of the RNDVRQSP table.
    ''' </value>
    <EntityKey(2)> Public Property SP As Decimal
    ''' <summary>
    ''' Gets or sets the version identifier of the Specification Process.
    ''' This property is auto-implemented to interface with a database column in RNDVRQSP table.
    ''' </summary>
    ''' <value>
    ''' Represents the specific version number of the SP that is associated with the RQ.
    ''' </value>
    <EntityKey(3)> Public Property SP_VERSION As Decimal
    ''' <summary>
    ''' Gets or sets the associated Research Development Project navigation property.
    ''' </summary>
    ''' <remarks>
    ''' This virtual property establishes the relationship to the RQ entity,
    ''' allowing for efficient data retrieval when loading related entities.
    ''' </remarks>
    Public Overridable Property RndvRq As RndvRq
    ''' <summary>
    ''' Gets or sets the associated Specification Process navigation property.
    ''' </summary>
    ''' <remarks>
    ''' This virtual property establishes the relationship to the SP entity,
    ''' allowing for efficient data retrieval when loading related entities.
    ''' Entity Framework will automatically resolve the appropriate SP based on 
    ''' the SP and SP_VERSION properties.
    ''' </remarks>
    Public Overridable Property RndvSp As RndvSp
    ''' <summary>
    ''' Returns a string representation of this entity.
    ''' </summary>
    ''' <returns>
    ''' A string containing details about the RQ, SP number, and version.
    ''' </returns>
    ''' <remarks>
    ''' This method leverages the GetStringFunction from the RnDConnection class
    ''' to provide a formatted, readable representation of the entity.
    ''' </remarks>
    Public Overrides Function ToString() As String
        ' This link implements neither IAuditable nor IHasAuditableEntity and has no history
        ' attributes, so changes to it leave no record in a history table. SP_VERSION is the
        ' third key, so one request can be tied to several versions of the same specification,
        ' each as its own row. All three key parts must be set to find or remove a specific
        ' link.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
