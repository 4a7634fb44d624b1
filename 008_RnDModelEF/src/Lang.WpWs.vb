' Defines the per-language text rows for the WP and WS entity families; each row is keyed by its
' parent's key columns plus LANG_ID. Each class exposes LanguageId and ParentEntity through the
' language interfaces, and the value-bearing classes also expose a single text column as the
' interface Value. RndvWpLang and RndvWpAuLang carry their own audit context columns and return
' themselves as the auditable entity. RndvWsAuLang, RndvWsIcAuLang and RndvWsIiLang hand auditing
' to their parent navigation instead. In every class the ParentEntity setter discards its
' argument, so the parent can only come from the navigation property.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports LorriVio
Imports LorriVio.Logger

#Region " RNDT tables "

#Region " RNDV tables "

''' <summary>
''' Rows are linked to the RndvWpHs history table with RndvWpHsDetails as the detail type.
''' RndvWpAuLang uses the same history table but a different detail type.
''' </summary>
<HistoryTable(GetType(RndvWpHs)), HistoryDetails(GetType(RndvWpHsDetails))>
Public Class RndvWpLang
    Inherits BaseEntity
    Implements IEntity, Common.Interfaces.ILanguageEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity

    ''' <summary>
    ''' This is an alias over LANG_ID with no storage of its own, so writing LanguageId changes the
    ''' second key column directly.
    ''' </summary>
    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the RndvWp navigation and gives Nothing when it has not been loaded or
    ''' assigned. The setter ignores its value, so assigning through the interface does nothing;
    ''' attach a parent through RndvWp or the WP key instead.
    ''' </summary>
    Public Overridable Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return RndvWp
        End Get
        Set(value As Common.History.IAuditable)

        End Set
    End Property

    ''' <summary>
    ''' The EntityKey ordinals fix the composite key order as WP, then LANG_ID.
    ''' </summary>
    <EntityKey(1)> Public Property WP As Decimal
    <EntityKey(2)> Public Property LANG_ID As Decimal

#Region "Mapped Columns"
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String
#End Region

#Region "Context Columns"
    ' we do not need to set this column we get it from the WHAT property implemented from the IEntity interface
    Private Property mWHAT As String
    ''' <summary>
    ''' Once mWHAT holds the LANG_Update_Lang description, every later assignment is dropped.
    ''' Example: set "A", then the LANG_Update_Lang description, then "B"; WHAT still returns the
    ''' LANG_Update_Lang description.
    ''' </summary>
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            If mWHAT <> RnD.Common.Enums.What.LANG_Update_Lang.GetDescription Then
                ' Change the uni-setter to manually set this column to make changes in Default entity, LANG and AUDIT tables
                ' Only if we update other entity than LANG, or the same entity we update
                mWHAT = value
            End If

        End Set
    End Property

    ' Here we set this column to store description of the What value set
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    ' Here we set this column to keep Transaction sequence, the same sequence for all actions done in the same moment
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    ' Here we set this column to keep Event sequence, a new sequence for each action (except if the user change multiple tabs at the same time)
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' New instances start with history enabled; a caller must set this to False to keep a change
    ''' out of history.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

#End Region

    ''' <summary>
    ''' The row returns itself, so the WHAT, TR_SEQ and EV_SEQ values set on this language row are
    ''' the ones used for auditing.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


#Region "Navigation Properties"

    ''' <summary>
    ''' Because the property is Overridable, Entity Framework can override it in a proxy for lazy
    ''' loading; ParentEntity depends on this navigation.
    ''' </summary>
    Public Overridable Property RndvWp() As RndvWp


#End Region

#Region "Methods"

    ''' <summary>
    ''' Text formatting is delegated to RnDConnection.GetStringFunction, which every class in this
    ''' file uses in the same way.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class

''' <summary>
''' Shares the RndvWpHs history table with RndvWpLang but records details through RndvWpAuHsDetails.
''' </summary>
<HistoryTable(GetType(RndvWpHs)), HistoryDetails(GetType(RndvWpAuHsDetails))>
Public Class RndvWpAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.IHasAuditableEntity, Common.Interfaces.ILanguageEntityHasValue, IEntity, Common.History.IAuditable

    ''' <summary>
    ''' This is an alias over LANG_ID, which is the fourth key column here.
    ''' </summary>
    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the RndvWpAu navigation, and the setter discards its value, as in
    ''' RndvWpLang.
    ''' </summary>
    Public Overridable Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvWpAu
        End Get
        Set(value As Common.History.IAuditable)

        End Set
    End Property

    ''' <summary>
    ''' The interface Value is exposed as LanguageValue because Visual Basic names are
    ''' case-insensitive, so a property named Value would clash with the VALUE column.
    ''' </summary>
    Public Property LanguageValue As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(newValue As String)
            VALUE = newValue
        End Set
    End Property

    ''' <summary>
    ''' The key order is WP, AU, AUSEQ, LANG_ID, and the first three identify the parent RndvWpAu
    ''' row.
    ''' </summary>
    <EntityKey(1)> Public Property WP As Decimal
    <EntityKey(2)> Public Property AU As Decimal
    <EntityKey(3)> Public Property AUSEQ As Decimal
    <EntityKey(4)> Public Property LANG_ID As Decimal

#Region "Mapped Columns"
    Public Property VALUE As String

#End Region

#Region "Context Columns"
    ' we do not need to set this column we get it from the WHAT property implemented from the IEntity interface
    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' The same rule applies as in RndvWpLang: after WHAT holds the LANG_Update_Lang
            ' description, later assignments are ignored.
            If mWHAT <> RnD.Common.Enums.What.LANG_Update_Lang.GetDescription Then
                ' Change the uni-setter to manually set this column to make changes in Default entity, LANG and AUDIT tables
                ' Only if we update other entity than LANG, or the same entity we update
                mWHAT = value
            End If

        End Set
    End Property

    ' Here we set this column to store description of the What value set
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    ' Here we set this column to keep Transaction sequence, the same sequence for all actions done in the same moment
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    ' Here we set this column to keep Event sequence, a new sequence for each action (except if the user change multiple tabs at the same time)
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

#End Region

    ''' <summary>
    ''' The row returns itself, so the audit context columns of this class are used rather than
    ''' those of the RndvWpAu parent.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#Region "Navigation Properties"

    Public Overridable Property RndvWpAu() As RndvWpAu


#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class

#End Region

#Region "RNDT tables"

#Region "RNDV tables"

''' <summary>
''' Has no history attributes and does not implement IAuditable or IHasAuditableEntity, so it
''' carries no WHAT or sequence columns of its own.
''' </summary>
Public Class RndvWsLang
    Inherits BaseEntity
    Implements IEntity, Common.Interfaces.ILanguageEntity

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' The setter discards its value; the parent comes only from the RndvWs navigation and is
    ''' Nothing until that is loaded or set.
    ''' </summary>
    Public Overridable Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return RndvWs
        End Get
        Set(value As Common.History.IAuditable)

        End Set
    End Property

    ''' <summary>
    ''' The key order is WS, then LANG_ID.
    ''' </summary>
    <EntityKey(1)> Public Property WS As Decimal
    <EntityKey(2)> Public Property LANG_ID As Decimal

#Region "Mapped Columns"
    Public Property WT_SHORT_DESC As String
    Public Property DESCRIPTION As String

#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvWs() As RndvWs


#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class

''' <summary>
''' Holds one translated VALUE per WS, AU, AUSEQ and language, and reports its parent as the
''' auditable entity.
''' </summary>
Public Class RndvWsAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue, Common.Interfaces.IHasAuditableEntity, IEntity

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public Overridable Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvWsAu
        End Get
        Set(value As Common.History.IAuditable)

        End Set
    End Property

    ''' <summary>
    ''' Named LanguageValue for the same case-insensitivity reason as in RndvWpAuLang, and it maps
    ''' straight to VALUE.
    ''' </summary>
    Public Property LanguageValue As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(newValue As String)
            VALUE = newValue
        End Set
    End Property

    ''' <summary>
    ''' Returns ParentEntity, which is the RndvWsAu navigation, so audit context is taken from the
    ''' parent; this is Nothing when the navigation is not loaded.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property

    ''' <summary>
    ''' The key order is WS, AU, AUSEQ, LANG_ID.
    ''' </summary>
    <EntityKey(1)> Public Property WS As Decimal
    <EntityKey(2)> Public Property AU As Decimal
    <EntityKey(3)> Public Property AUSEQ As Decimal
    <EntityKey(4)> Public Property LANG_ID As Decimal

#Region "Mapped Columns"
    Public Property VALUE As String
#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvWsAu() As RndvWsAu


#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class

''' <summary>
''' Holds three translated texts per WS, IC, ICNODE and language; like RndvWsLang, it takes no part
''' in auditing.
''' </summary>
Public Class RndvWsIcLang
    Inherits BaseEntity
    Implements IEntity, Common.Interfaces.ILanguageEntity

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the RndvWsIc navigation, and the setter ignores assignments.
    ''' </summary>
    Public Overridable Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return RndvWsIc
        End Get
        Set(value As Common.History.IAuditable)

        End Set
    End Property

    ''' <summary>
    ''' The key order is WS, IC, ICNODE, LANG_ID, and the first three match the parent RndvWsIc row.
    ''' </summary>
    <EntityKey(1)> Public Property WS As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property LANG_ID As Decimal

#Region "Mapped Columns"
    Public Property IC_SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public Property DSP_TITLE As String

#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvWsIc() As RndvWsIc

#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class

''' <summary>
''' Holds one translated VALUE per WS, IC, ICNODE, AU, AUSEQ and language, and delegates auditing to
''' its parent.
''' </summary>
Public Class RndvWsIcAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue, Common.Interfaces.IHasAuditableEntity, IEntity

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the RndvWsIcAu navigation, and the setter ignores assignments.
    ''' </summary>
    Public Overridable Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvWsIcAu
        End Get
        Set(value As Common.History.IAuditable)

        End Set
    End Property

    Public Property LanguageValue As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(newValue As String)
            VALUE = newValue
        End Set
    End Property

    ''' <summary>
    ''' Audit context comes from the RndvWsIcAu parent through ParentEntity, so that navigation must
    ''' be present for auditing to find an entity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property

    ''' <summary>
    ''' There are six key parts in order: WS, IC, ICNODE, AU, AUSEQ, LANG_ID.
    ''' </summary>
    <EntityKey(1)> Public Property WS As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property AU As Decimal
    <EntityKey(5)> Public Property AUSEQ As Decimal
    <EntityKey(6)> Public Property LANG_ID As Decimal


#Region "Mapped Columns"
    Public Property VALUE As String
#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvWsIcAu() As RndvWsIcAu


#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class

#End Region

#End Region

''' <summary>
''' Value-bearing language row whose interface Value is the IIVALUE column; II_SHORT_DESC and
''' DSP_TITLE are reachable only through their own properties.
''' </summary>
Public Class RndvWsIiLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue, Common.Interfaces.IHasAuditableEntity, IEntity

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the RndvWsIi navigation, and the setter discards its argument.
    ''' </summary>
    Public Overridable Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvWsIi
        End Get
        Set(value As Common.History.IAuditable)

        End Set
    End Property

    ''' <summary>
    ''' Here the property can be named Value because the column is IIVALUE, so there is no
    ''' case-insensitive clash.
    ''' </summary>
    Public Property Value As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return IIVALUE
        End Get
        Set(value As String)
            IIVALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the RndvWsIi parent, so this row has no audit context of its own.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property

    ''' <summary>
    ''' The key order is WS, IC, ICNODE, II, IINODE, LANG_ID, and the first five match the parent
    ''' RndvWsIi row.
    ''' </summary>
    <EntityKey(1)> Public Property WS As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property II As Decimal
    <EntityKey(5)> Public Property IINODE As Decimal
    <EntityKey(6)> Public Property LANG_ID As Decimal


#Region "Mapped Columns"
    Public Property II_SHORT_DESC As String
    Public Property IIVALUE As String
    Public Property DSP_TITLE As String

#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvWsIi() As RndvWsIi


#End Region

#Region "Methods"

    ''' <summary>
    ''' Formatting goes through the same shared RnDConnection.GetStringFunction as the other classes
    ''' in this file.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class

#End Region
