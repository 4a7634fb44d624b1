' Defines per-language text rows for several parent records, each identified by a composite key
' whose last part is LANG_ID. Every class exposes LanguageId as an alias of LANG_ID and returns
' its navigation property as ParentEntity. Classes implementing ILanguageEntityHasValue map the
' interface's Value onto one text column and report their parent as the auditable entity, so their
' edits are audited against the parent. RndvRtClLang instead carries its own audit fields and
' history attributes and reports itself. ToString in every class delegates to
' RnDConnection.GetStringFunction.
#Region "Imports"

Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Extensions
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums

#End Region

''' <summary>
''' These attributes link this row type to RndvRtClHs and RndvRtClHsDetails as its history types; no
''' other class here carries them.
''' </summary>
<HistoryTable(GetType(RndvRtClHs))>
<HistoryDetails(GetType(RndvRtClHsDetails))>
Public Class RndvRtClLang : Inherits BaseEntity : Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity

#Region "ILanguage Implementation"

    ''' <summary>
    ''' LanguageId only reads and writes LANG_ID, so interface-based code and the key property
    ''' always see the same value.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever the navigation property holds, so it is Nothing until that navigation is
    ''' set or loaded.
    ''' </summary>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvRtCl
        End Get
    End Property


    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.CL_LANG_chng, later assignments are silently
            ' ignored, so that marker survives any later write; while it holds anything else,
            ' every assignment is stored.
            If mWHAT <> EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.CL_LANG_chng) Then mWHAT = value
        End Set
    End Property

    ''' <summary>
    ''' These audit fields exist to satisfy IAuditable; this class only stores them and sets none of
    ''' them.
    ''' </summary>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

    ''' <summary>
    ''' Key order is RT_CL then LANG_ID, giving at most one row per RT_CL and language.
    ''' </summary>
    <EntityKey(1)> Public Property RT_CL As String
    <EntityKey(2)> Public Property LANG_ID As Decimal
    Public Property DESCRIPTION As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


    ''' <summary>
    ''' Overridable lets Entity Framework override this navigation in a proxy for lazy loading.
    ''' </summary>
    Public Overridable Property RndvRtCl As RndvRtCl


    ''' <summary>
    ''' New instances start with history enabled.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns Me, unlike the value-bearing classes below, which return their parent, so audit for
    ''' this row is kept on the row itself.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
End Class
''' <summary>
''' Holds short and long descriptions of an SC record per language; it implements neither IAuditable
''' nor IHasAuditableEntity, so it has no audit hook of its own.
''' </summary>
Public Class RndvScLang : Inherits BaseEntity : Implements ILanguageEntity, IEntity


#Region "ILanguage Implementation"

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvSc
        End Get
    End Property
#End Region

    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property LANG_ID As Decimal
    Public Property ST_SHORT_DESC As String
    Public Property DESCRIPTION As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


    Public Overridable Property RndvSc As RndvSc

End Class
''' <summary>
''' Holds one translated VALUE for an RndvScAu record, keyed by SC, AU, AUSEQ and LANG_ID in that
''' order.
''' </summary>
Public Class RndvScAuLang : Inherits BaseEntity : Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity

#Region "ILanguage Implementation"

    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvScAu
        End Get
    End Property


    ''' <summary>
    ''' Maps the interface's Value onto the VALUE column; Me.VALUE is required because VB names are
    ''' case-insensitive, so a bare VALUE here would mean the setter parameter.
    ''' </summary>
    Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to ParentEntity, so changes to a translation are attributed to the RndvScAu
    ''' parent, and this is Nothing whenever that navigation is.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property
#End Region


    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property AU As Decimal
    <EntityKey(3)> Public Property AUSEQ As Decimal
    <EntityKey(4)> Public Property LANG_ID As Decimal
    Public Property VALUE As String

#Region "Navigation Collections"

    Public Overridable Property RndvScAu As RndvScAu

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
''' <summary>
''' Holds short description, description and display title of an IC node per language, with no audit
''' hook; key is SC, IC, ICNODE, LANG_ID.
''' </summary>
Public Class RndvScIcLang : Inherits BaseEntity : Implements ILanguageEntity, IEntity


#Region "ILanguage Implementation"

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvScIc
        End Get
    End Property


#End Region

    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property LANG_ID As Decimal
    Public Property IC_SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public Property DSP_TITLE As String

#Region "Navigation Collections"

    Public Overridable Property RndvScIc As RndvScIc

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
''' <summary>
''' Translated VALUE for an RndvScIcAu record; the six-part key extends RndvScIcLang's key with AU
''' and AUSEQ before LANG_ID.
''' </summary>
Public Class RndvScIcAuLang : Inherits BaseEntity : Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity

#Region "ILanguage Implementation"

    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvScIcAu
        End Get
    End Property
    ''' <summary>
    ''' As in RndvScAuLang, Me.VALUE is needed to reach the property rather than the setter
    ''' parameter.
    ''' </summary>
    Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Audit is routed to the RndvScIcAu parent through ParentEntity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property
#End Region

    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property AU As Decimal
    <EntityKey(5)> Public Property AUSEQ As Decimal
    <EntityKey(6)> Public Property LANG_ID As Decimal
    Public Property VALUE As String


#Region "Navigation Collections"

    Public Overridable Property RndvScIcAu As RndvScIcAu

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
''' <summary>
''' Translated text for an II node beneath an IC node, keyed by SC, IC, ICNODE, II, IINODE and
''' LANG_ID.
''' </summary>
Public Class RndvScIiLang : Inherits BaseEntity : Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity

#Region "ILanguage Implementation"

    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvScIi
        End Get
    End Property
    ''' <summary>
    ''' Here the interface's Value is stored in IIVALUE, not in II_SHORT_DESC or DSP_TITLE; inside
    ''' the setter, value is the parameter.
    ''' </summary>
    Public Property Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return IIVALUE
        End Get
        Set(value As String)
            IIVALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Audit is attributed to the RndvScIi parent.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property
#End Region


    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property II As Decimal
    <EntityKey(5)> Public Property IINODE As Decimal
    <EntityKey(6)> Public Property LANG_ID As Decimal
    Public Property II_SHORT_DESC As String
    Public Property IIVALUE As String
    Public Property DSP_TITLE As String

#Region "Navigation Collections"

    Public Overridable Property RndvScIi As RndvScIi

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
''' <summary>
''' Translated text for an ME node, identified by an eight-part key running SC, PG, PGNODE, PA,
''' PANODE, ME, MENODE, LANG_ID.
''' </summary>
Public Class RndvScMeLang : Inherits BaseEntity : Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity

#Region "ILanguage Implementation"

    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvScMe
        End Get
    End Property
    ''' <summary>
    ''' The interface's Value reads and writes VALUE_S, leaving ME_SHORT_DESC and DESCRIPTION
    ''' untouched.
    ''' </summary>
    Public Property Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE_S
        End Get
        Set(value As String)
            VALUE_S = value
        End Set
    End Property

    ''' <summary>
    ''' Audit is attributed to the RndvScMe parent, and is Nothing when that navigation is unset.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property
#End Region


    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property PG As Decimal
    <EntityKey(3)> Public Property PGNODE As Decimal
    <EntityKey(4)> Public Property PA As Decimal
    <EntityKey(5)> Public Property PANODE As Decimal
    ''' <summary>
    ''' Brackets are required because ME collides with the VB keyword Me.
    ''' </summary>
    <EntityKey(6)> Public Property [ME] As Decimal
    <EntityKey(7)> Public Property MENODE As Decimal
    <EntityKey(8)> Public Property LANG_ID As Decimal
    Public Property ME_SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public Property VALUE_S As String

#Region "Navigation Collections"

    Public Overridable Property RndvScMe As RndvScMe

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
