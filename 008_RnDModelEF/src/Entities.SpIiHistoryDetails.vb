' Defines four history-detail records, one per named region, that each pair a multi-part key with
' the same five audit fields. Each key part is a Decimal property backed by a private field and
' tagged with an EntityKey ordinal. The audit fields are auto-properties that satisfy the history
' interfaces, so any caller typed on IExtendedAuditEntity can read all four records alike. Each
' class turns itself into text by handing itself to RnDConnection.GetStringFunction rather than
' building a string locally. A new instance starts with every Decimal at 0 and every String at
' Nothing until a caller sets them.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

#Region "Generated"

#Region "RNDV_SP_II_HS_DETAILS"

''' <summary>
''' Record for the RNDV_SP_II_HS_DETAILS region, with a five-part key (SP, SP_VERSION, IC, ICNODE,
''' IINODE). The other three classes here begin with the same five key parts in the same order.
''' </summary>
Public Class RndvSpIiHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

#Region "RNDV_SP_II_HS_DETAILS Property Declaration"

    Private _SP As Decimal
    ''' <summary>
    ''' The number passed to EntityKey gives this property's position in the composite key. Here the
    ''' numbers run 1 to 5 with no gaps, so inserting a new key part means renumbering every part
    ''' that follows it.
    ''' </summary>
    <EntityKey(1)>
    Public Property SP() As Decimal
        Get
            Return _SP
        End Get
        Set(ByVal value As Decimal)
            _SP = value
        End Set
    End Property

    Private _SP_VERSION As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION() As Decimal
        Get
            Return _SP_VERSION
        End Get
        Set(ByVal value As Decimal)
            _SP_VERSION = value
        End Set
    End Property

    Private _IC As Decimal
    <EntityKey(3)>
    Public Property IC() As Decimal
        Get
            Return _IC
        End Get
        Set(ByVal value As Decimal)
            _IC = value
        End Set
    End Property

    Private _ICNODE As Decimal
    <EntityKey(4)>
    Public Property ICNODE() As Decimal
        Get
            Return _ICNODE
        End Get
        Set(ByVal value As Decimal)
            _ICNODE = value
        End Set
    End Property

    Private _IINODE As Decimal
    ''' <summary>
    ''' IINODE is the last key part (position 5) in this class, while the PPSG and spreadsheet
    ''' classes continue past it.
    ''' </summary>
    <EntityKey(5)>
    Public Property IINODE() As Decimal
        Get
            Return _IINODE
        End Get
        Set(ByVal value As Decimal)
            _IINODE = value
        End Set
    End Property

    ''' <summary>
    ''' TR_SEQ and EV_SEQ bind to IAuditEntity members even though only IEntity and
    ''' IExtendedAuditEntity are listed. That compiles only because IAuditEntity is reached through
    ''' one of those listed interfaces. None of the five audit properties carries EntityKey, so none
    ''' of them is a key part.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are required because PROPERTY is a reserved word in Visual Basic. Callers see
    ''' the member simply as PROPERTY.
    ''' </summary>
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region

    ''' <summary>
    ''' The text form comes entirely from RnDConnection.GetStringFunction, so changing the output
    ''' format happens there and not in this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

#End Region

#Region "RNDV_SP_II_PPSG_CELL_HS_DETAILS"

''' <summary>
''' Cell-level record for the RNDV_SP_II_PPSG_CELL_HS_DETAILS region. It shares the first five key
''' parts with RndvSpIiHsDetails and adds PR_SEQ and LY_SEQ for a seven-part key.
''' </summary>
Public Class RndvSpIiPpsgCellHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

#Region "RNDV_SP_II_PPSG_CELL_HS_DETAILS Property Declaration"

    Private _SP As Decimal
    <EntityKey(1)>
    Public Property SP() As Decimal
        Get
            Return _SP
        End Get
        Set(ByVal value As Decimal)
            _SP = value
        End Set
    End Property

    Private _SP_VERSION As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION() As Decimal
        Get
            Return _SP_VERSION
        End Get
        Set(ByVal value As Decimal)
            _SP_VERSION = value
        End Set
    End Property

    Private _IC As Decimal
    <EntityKey(3)>
    Public Property IC() As Decimal
        Get
            Return _IC
        End Get
        Set(ByVal value As Decimal)
            _IC = value
        End Set
    End Property

    Private _ICNODE As Decimal
    <EntityKey(4)>
    Public Property ICNODE() As Decimal
        Get
            Return _ICNODE
        End Get
        Set(ByVal value As Decimal)
            _ICNODE = value
        End Set
    End Property

    Private _IINODE As Decimal
    <EntityKey(5)>
    Public Property IINODE() As Decimal
        Get
            Return _IINODE
        End Get
        Set(ByVal value As Decimal)
            _IINODE = value
        End Set
    End Property

    Private _PR_SEQ As Decimal
    ''' <summary>
    ''' PR_SEQ is key position 6 here and also in RndvSpIiPpsgRowHsDetails, which ends at this
    ''' position.
    ''' </summary>
    <EntityKey(6)>
    Public Property PR_SEQ() As Decimal
        Get
            Return _PR_SEQ
        End Get
        Set(ByVal value As Decimal)
            _PR_SEQ = value
        End Set
    End Property

    Private _LY_SEQ As Decimal
    ''' <summary>
    ''' LY_SEQ is position 7 and closes the key. It is the only part that separates this cell key
    ''' from the otherwise identical row key.
    ''' </summary>
    <EntityKey(7)>
    Public Property LY_SEQ() As Decimal
        Get
            Return _LY_SEQ
        End Get
        Set(ByVal value As Decimal)
            _LY_SEQ = value
        End Set
    End Property

    ''' <summary>
    ''' These are the same five audit members as in the other classes, bound to the same interface
    ''' members.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region

    ''' <summary>
    ''' Text conversion is delegated exactly as in the other three classes.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

#End Region

#Region "RNDV_SP_II_PPSG_ROW_HS_DETAILS"

''' <summary>
''' Row-level record for the RNDV_SP_II_PPSG_ROW_HS_DETAILS region. Its key equals the first six
''' parts of the PPSG cell key: the five shared parts plus PR_SEQ, without LY_SEQ.
''' </summary>
Public Class RndvSpIiPpsgRowHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

#Region "RNDV_SP_II_PPSG_ROW_HS_DETAILS Property Declaration"

    Private _SP As Decimal
    <EntityKey(1)>
    Public Property SP() As Decimal
        Get
            Return _SP
        End Get
        Set(ByVal value As Decimal)
            _SP = value
        End Set
    End Property

    Private _SP_VERSION As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION() As Decimal
        Get
            Return _SP_VERSION
        End Get
        Set(ByVal value As Decimal)
            _SP_VERSION = value
        End Set
    End Property

    Private _IC As Decimal
    <EntityKey(3)>
    Public Property IC() As Decimal
        Get
            Return _IC
        End Get
        Set(ByVal value As Decimal)
            _IC = value
        End Set
    End Property

    Private _ICNODE As Decimal
    <EntityKey(4)>
    Public Property ICNODE() As Decimal
        Get
            Return _ICNODE
        End Get
        Set(ByVal value As Decimal)
            _ICNODE = value
        End Set
    End Property

    Private _IINODE As Decimal
    <EntityKey(5)>
    Public Property IINODE() As Decimal
        Get
            Return _IINODE
        End Get
        Set(ByVal value As Decimal)
            _IINODE = value
        End Set
    End Property

    Private _PR_SEQ As Decimal
    ''' <summary>
    ''' PR_SEQ at position 6 is the final key part for this row record.
    ''' </summary>
    <EntityKey(6)>
    Public Property PR_SEQ() As Decimal
        Get
            Return _PR_SEQ
        End Get
        Set(ByVal value As Decimal)
            _PR_SEQ = value
        End Set
    End Property

    ''' <summary>
    ''' Only the key properties above differ between this class and its siblings. This audit block
    ''' is identical in every class.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

#End Region

#Region "RNDV_SP_II_SPREAD_SHEET_CELL_HS_DETAILS"

''' <summary>
''' Record for the RNDV_SP_II_SPREAD_SHEET_CELL_HS_DETAILS region, with the longest key in this
''' file: the five shared parts followed by SS_ID, WS_ID, ROW_ID and ID, nine parts in total.
''' </summary>
Public Class RndvSpIiSpreadSheetCellHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

#Region "RNDV_SP_II_SPREAD_SHEET_CELL_HS_DETAILS Property Declaration"

    Private _SP As Decimal
    <EntityKey(1)>
    Public Property SP() As Decimal
        Get
            Return _SP
        End Get
        Set(ByVal value As Decimal)
            _SP = value
        End Set
    End Property

    Private _SP_VERSION As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION() As Decimal
        Get
            Return _SP_VERSION
        End Get
        Set(ByVal value As Decimal)
            _SP_VERSION = value
        End Set
    End Property

    Private _IC As Decimal
    <EntityKey(3)>
    Public Property IC() As Decimal
        Get
            Return _IC
        End Get
        Set(ByVal value As Decimal)
            _IC = value
        End Set
    End Property

    Private _ICNODE As Decimal
    <EntityKey(4)>
    Public Property ICNODE() As Decimal
        Get
            Return _ICNODE
        End Get
        Set(ByVal value As Decimal)
            _ICNODE = value
        End Set
    End Property

    Private _IINODE As Decimal
    <EntityKey(5)>
    Public Property IINODE() As Decimal
        Get
            Return _IINODE
        End Get
        Set(ByVal value As Decimal)
            _IINODE = value
        End Set
    End Property

    Private _SS_ID As Decimal
    ''' <summary>
    ''' SS_ID continues the numbering at 6, right after the five parts shared with the other
    ''' classes.
    ''' </summary>
    <EntityKey(6)>
    Public Property SS_ID() As Decimal
        Get
            Return _SS_ID
        End Get
        Set(ByVal value As Decimal)
            _SS_ID = value
        End Set
    End Property

    Private _WS_ID As Decimal
    ''' <summary>
    ''' WS_ID takes position 7, between SS_ID and ROW_ID, so the ordinals follow the order in which
    ''' the properties are declared.
    ''' </summary>
    <EntityKey(7)>
    Public Property WS_ID() As Decimal
        Get
            Return _WS_ID
        End Get
        Set(ByVal value As Decimal)
            _WS_ID = value
        End Set
    End Property

    Private _ROW_ID As Decimal
    <EntityKey(8)>
    Public Property ROW_ID() As Decimal
        Get
            Return _ROW_ID
        End Get
        Set(ByVal value As Decimal)
            _ROW_ID = value
        End Set
    End Property

    Private _ID As Decimal
    ''' <summary>
    ''' ID takes position 9, the highest ordinal in this file. Any added key part would need
    ''' position 10 or a renumbering of the earlier parts.
    ''' </summary>
    <EntityKey(9)>
    Public Property ID() As Decimal
        Get
            Return _ID
        End Get
        Set(ByVal value As Decimal)
            _ID = value
        End Set
    End Property

    ''' <summary>
    ''' Audit fields sit outside the nine-part key. As in every class, the String members stay
    ''' Nothing until a caller assigns them.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements RnD.Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements RnD.Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region

    ''' <summary>
    ''' The whole record, including all nine key parts, is passed to
    ''' RnDConnection.GetStringFunction, so this class holds no formatting logic of its own.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

#End Region

#End Region
