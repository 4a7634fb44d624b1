' Defines an entity row keyed by three decimal fields, holding component, quantity, scrap and cost
' columns plus audit and access-right members. Two values are stored as text columns (LOG_HS_STR,
' AR_STR) and exposed as typed properties (LOG_HS, AR). The typed properties convert through
' EdmFunctions and GetDescription, so each typed property and its text column share one backing
' field. The access-right interface reads from AR and from the related RndvBomExplosionAc rows.
' The IAuditable members carry the WHAT marker and the transaction and event sequence numbers.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.History

''' <summary>
''' The attribute ties this entity's history rows to RndvBomExplosionHs.
''' </summary>
<HistoryTable(GetType(RndvBomExplosionHs))>
Public Class RndvBomExplosion
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity, IEntityWithAccessRights

#Region " Concrete AccessRights "

    ''' <summary>
    ''' This is the interface view of the access right; reads and writes pass through AR, so the
    ''' value always ends up in the AR_STR text column.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list on every read by casting each related access row, so callers get a
    ''' snapshot rather than the live collection.
    ''' </summary>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvBomExplosionAc.Cast(Of IAccessRightEntity).ToList()
        End Get
    End Property

#End Region

    ''' <summary>
    ''' This field backs the text form of LOG_HS; the public property is marked Obsolete and its
    ''' setter is protected, so outside code goes through LOG_HS.
    ''' </summary>
    Private _LOG_HS_STR As String
    <Obsolete()>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The getter converts the stored text on each read, and the setter stores the enum's
    ''' description text, so no typed state is kept apart from LOG_HS_STR.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property
    ''' <summary>
    ''' BOM_EXP_NO, MOP_SEQ_NO and SEQ are the key properties, in key order 3, 4 and 5.
    ''' </summary>
    <EntityKey(3)> Public Property BOM_EXP_NO As Decimal
    <EntityKey(4)> Public Property MOP_SEQ_NO As Decimal
    <EntityKey(5)> Public Property SEQ As Decimal
    Public Property BOM_LEVEL As Decimal
    Public Property COMPONENT_SP As Decimal
    Public Property COMPONENT_SP_VALUE As String
    Public Property COMPONENT_VERSION As Nullable(Of Decimal)
    Public Property DESCRIPTION As String
    Public Property LO As Decimal
    Public Property ALTERNATIVE As Nullable(Of Decimal)
    Public Property USAGE As Nullable(Of Decimal)
    Public Property PA_SOURCE As String
    Public Property INGREDIENT As String
    Public Property PHANTOM As String
    Public Property RECURSIVE_STOP As String
    Public Property ACCESS_STOP As String
    Public Property QTY As Decimal
    Public Property UOM As String
    Public Property CONV_FACTOR As Nullable(Of Decimal)
    Public Property TO_UNIT As String
    Public Property SCRAP As Nullable(Of Decimal)
    Public Property CALC_QTY As Decimal
    Public Property CALC_QTY_WITH_SCRAP As Decimal
    Public Property COST As Nullable(Of Double)
    Public Property COST_WITH_SCRAP As Nullable(Of Double)
    Public Property CALC_COST As Nullable(Of Double)
    Public Property CALC_COST_WITH_SCRAP As Nullable(Of Double)
    Public Property CALCULATED As String
    Public Property ALT_PRICE_TYPE As String
    Public Property STYPE As Nullable(Of Decimal)
    Public Property ASSEMBLY_SCRAP As Nullable(Of Decimal)
    Public Property COMPONENT_SCRAP As Nullable(Of Decimal)
    Public Property LEAD_TIME_OFFSET As Nullable(Of Decimal)
    Public Property ITEM_CATEGORY As String
    Public Property ISSUE_LOCATION As String
    Public Property BOM_ITEM_TYPE As String
    Public Property OPERATIONAL_STEP As Nullable(Of Decimal)
    Public Property MIN_QTY As Nullable(Of Decimal)
    Public Property MAX_QTY As Nullable(Of Decimal)
    Public Property CODE As String
    Public Property ALT_GROUP As String
    Public Property RELEVENCY_TO_COSTING As String
    Public Property BULK_MATERIAL As String

    ''' <summary>
    ''' This field backs the text form of AR, with the same Obsolete and protected-setter pattern as
    ''' LOG_HS_STR.
    ''' </summary>
    Private _AR_STR As String
    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same round trip as LOG_HS: the AccessRight is kept only as its description in
    ''' AR_STR and is converted back on each read.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

#Region " WHAT - Should Not manually use this property "

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the data-migration operation description, later assignments are
            ' ignored, so that marker survives any further changes; any other current value is
            ' simply overwritten.
            If mWHAT <> RnD.Common.Enums.What.OperationS3DataMigration.GetDescription() Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History recording is on by default for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the entity itself, since it implements IAuditable directly.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region
    ''' <summary>
    ''' These are the related access-right rows; the collection starts as an empty HashSet, so
    ''' adding needs no null check, and it is the source of the AccessRights view.
    ''' </summary>
    <AccessRightObject()>
    <ConfigurationalAccessRightObject()>
    Public Overridable Property RndvBomExplosionAc As ICollection(Of RndvBomExplosionAc) = New HashSet(Of RndvBomExplosionAc)
    Public Overridable Property RndvBomExplosionAu As ICollection(Of RndvBomExplosionAu) = New HashSet(Of RndvBomExplosionAu)

    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction and is not built from the
    ''' properties here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
