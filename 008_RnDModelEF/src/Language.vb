' Defines the per-language rows that hold translated text for several parent entities, one class
' per parent. Each class pairs an ordered composite key ending in LANG_ID with a navigation
' property to its parent. It exposes the language through LanguageId and the parent through
' ParentEntity. Classes that carry their own history attributes are auditable themselves and
' report themselves as AuditableEntity. The others hand auditing to the parent by returning
' ParentEntity.
Imports RnD.Common
Imports RnD.Common.Enums

Imports RnD.Model.EF.Attributes

''' <summary>
''' Holds one translated VALUE per language for an RndvScPgAu row, and records no history of its
''' own.
''' </summary>
Public Class RndvScPgAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity

#Region " Columns "

    ''' <summary>
    ''' The EntityKey numbers give the order of the composite key: the five parent key columns
    ''' first, then LANG_ID. Each language therefore gets one row per parent.
    ''' </summary>
    <EntityKey(1)> _
    Public Property SC As Decimal
    <EntityKey(2)> _
    Public Property PG As Decimal
    <EntityKey(3)> _
    Public Property PGNODE As Decimal
    <EntityKey(4)> _
    Public Property AU As Decimal
    <EntityKey(5)> _
    Public Property AUSEQ As Decimal
    <EntityKey(6)> _
    Public Property LANG_ID As Decimal
    ''' <summary>
    ''' VALUE is the text exposed through ILanguageEntityHasValue.Value, so generic language code
    ''' can read or write it without knowing this class.
    ''' </summary>
    Public Property VALUE As String Implements Common.Interfaces.ILanguageEntityHasValue.Value

#End Region

    ''' <summary>
    ''' Overridable so Entity Framework can substitute a lazy-loading proxy. It stays Nothing until
    ''' the parent is loaded or attached, and ParentEntity and AuditableEntity then return Nothing
    ''' too.
    ''' </summary>
    Public Overridable Property RndvScPgAu As RndvScPgAu

    ''' <summary>
    ''' LanguageId is an interface alias for the LANG_ID column, so both names read and write the
    ''' same stored value.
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
    ''' Returning the navigation property typed as IAuditable lets language-agnostic code reach the
    ''' owning entity's audit fields.
    ''' </summary>
    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvScPgAu
        End Get
    End Property

    ''' <summary>
    ''' Changes to this translation are attributed to the parent's audit trail rather than to this
    ''' row.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me.ParentEntity
        End Get
    End Property

    ''' <summary>
    ''' Text formatting is delegated to RnDConnection.GetStringFunction, which all six classes
    ''' share.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Material descriptions per language, keyed by MA then LANG_ID. It implements neither IAuditable
''' nor IHasAuditableEntity, so it exposes no AuditableEntity.
''' </summary>
Public Class RndvMaterialLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity

#Region " Columns "

    <EntityKey(1)> _
    Public Property MA As Decimal
    <EntityKey(2)> _
    Public Property LANG_ID As Decimal
    Public Property DESCRIPTION As String

#End Region

    Public Overridable Property RndvMaterial As RndvMaterial

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the material through the IAuditable interface, even though this class offers no
    ''' AuditableEntity of its own.
    ''' </summary>
    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvMaterial
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Name and description per language for RndvSs, keyed by SS then LANG_ID. The attributes name
''' RndvSsHs as its history table and RndvSsHsDetails as its history details.
''' </summary>
<HistoryTable(GetType(RndvSsHs))>
<HistoryDetails(GetType(RndvSsHsDetails))> _
Public Class RndvSsLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity

#Region " Columns "


    <EntityKey(1)> _
    Public Property SS As Decimal
    <EntityKey(2)> _
    Public Property LANG_ID As Decimal
    Public Property NAME As String
    Public Property DESCRIPTION As String

#End Region


    Public Overridable Property RndvSs As RndvSs

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvSs
        End Get
    End Property

    ''' <summary>
    ''' Backing store for WHAT, kept separate so the setter below can refuse changes.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the ObjectCreated description, later assignments are ignored. For
            ' example, setting the created marker and then a modification value leaves WHAT as the
            ' created marker, so a new row stays recorded as created.
            If mWHAT <> Common.Enums.What.ObjectCreated.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History is recorded by default and only stops when a caller sets this to False.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Unlike the ScPgAu and StIpAu translations, this row is its own auditable entity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Short and long descriptions per language for an RndvSt version, keyed by ST, VERSION, LANG_ID,
''' and written to the RndvStHs history table.
''' </summary>
<HistoryTable(GetType(RndvStHs))>
<HistoryDetails(GetType(RndvStHsDetails))> _
Public Class RndvStLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity

#Region " Columns "

    <EntityKey(1)> _
    Public Property ST As Decimal
    <EntityKey(2)> _
    Public Property VERSION As Decimal
    <EntityKey(3)> _
    Public Property LANG_ID As Decimal
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String

#End Region


    Public Overridable Property RndvSt As RndvSt

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvSt
        End Get
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Same guard as in RndvSsLang: after the created marker is set, WHAT cannot be
            ' overwritten.
            If mWHAT <> Common.Enums.What.ObjectCreated.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Per-language VALUE for an RndvStAu row. It shares the RndvStHs history table with RndvStLang but
''' uses RndvStAuHsDetails for its details.
''' </summary>
<HistoryTable(GetType(RndvStHs))>
<HistoryDetails(GetType(RndvStAuHsDetails))> _
Public Class RndvStAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity

#Region " Columns "

    <EntityKey(1)> _
    Public Property ST As Decimal
    <EntityKey(2)> _
    Public Property VERSION As Decimal
    <EntityKey(3)> _
    Public Property AU As Decimal
    <EntityKey(4)> _
    Public Property AUSEQ As Decimal
    <EntityKey(5)> _
    Public Property LANG_ID As Decimal
    Public Property VALUE As String Implements Common.Interfaces.ILanguageEntityHasValue.Value

#End Region

    Public Overridable Property RndvStAu As RndvStAu

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvStAu
        End Get
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Keeps the created marker once it is set, as in the other auditable language classes.
            If mWHAT <> Common.Enums.What.ObjectCreated.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Per-language VALUE for an RndvStIpAu row, with the widest key here: ST, VERSION, IP, SEQ, AU,
''' AUSEQ, then LANG_ID.
''' </summary>
Public Class RndvStIpAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity

#Region " Columns "

    <EntityKey(1)> _
    Public Property ST As Decimal
    <EntityKey(2)> _
    Public Property VERSION As Decimal
    <EntityKey(3)> _
    Public Property IP As Decimal
    <EntityKey(4)> _
    Public Property SEQ As Decimal
    <EntityKey(5)> _
    Public Property AU As Decimal
    <EntityKey(6)> _
    Public Property AUSEQ As Decimal
    <EntityKey(7)> _
    Public Property LANG_ID As Decimal
    Public Property VALUE As String Implements Common.Interfaces.ILanguageEntityHasValue.Value

#End Region


    Public Overridable Property RndvStIpAu As RndvStIpAu

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.RndvStIpAu
        End Get
    End Property

    ''' <summary>
    ''' Has no audit fields of its own, so auditing passes to the RndvStIpAu parent, and yields
    ''' Nothing if that parent is not loaded.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me.ParentEntity
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
