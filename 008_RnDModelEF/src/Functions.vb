' Defines four per-language text records, each tied to a parent entity through a numbered
' composite key and a navigation property. Every class maps its own key and text columns onto the
' language interfaces: LanguageId reads and writes LANG_ID, and ParentEntity returns the parent
' navigation. Each class also returns itself as AuditableEntity. The history attributes pair each
' record with a history table type and a history details type, and mark the parent navigation. All
' four share the same WHAT guard and the same optional audit fields.
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

#Region "RndvMtCellListLang"

''' <summary>
''' Keyed by MT, VERSION, CELL, INDEX_X, INDEX_Y and LANG_ID in that order. Two rows differ only by
''' LANG_ID when they hold the same cell's text in different languages.
''' </summary>
<HistoryTable(GetType(RndvMtHs)), HistoryDetails(GetType(RndvMtCellListHsDetails))>
Public Class RndvMtCellListLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity

    ''' <summary>
    ''' Wrapper over LANG_ID, so writing LanguageId and writing LANG_ID change the same stored
    ''' value.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the navigation property, so it is only as populated as RndvMtCellList is when read.
    ''' </summary>
    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvMtCellList
        End Get
    End Property

    ''' <summary>
    ''' The interface Value is routed to the VALUE_S column here, whereas the other value-bearing
    ''' classes declare a VALUE column that implements it directly.
    ''' </summary>
    Public Property Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE_S
        End Get
        Set(value As String)
            VALUE_S = value
        End Set
    End Property

    <EntityKey(1)>
    Public Property MT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property CELL As Decimal

    <EntityKey(4)>
    Public Property INDEX_X As Decimal

    <EntityKey(5)>
    Public Property INDEX_Y As Decimal

    <EntityKey(6)>
    Public Property LANG_ID As Decimal

    Public Property VALUE_S As String

    'Optional Properties
    Private Property mWHAT As String
    ''' <summary>
    ''' Once WHAT holds the ntv_db_saveCell description, later assignments are silently dropped. For
    ''' example, setting that description and then "X" leaves the description in place, while any
    ''' other first value can still be replaced.
    ''' </summary>
    Public Overloads Property WHAT As String
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ''Never override my WHAT
            If mWHAT <> RnD.Common.Enums.What.ntv_db_saveCell.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String
    Public Property TR_SEQ As Decimal
    Public Property EV_SEQ As Decimal
    ''' <summary>
    ''' Starts True for every new instance, so history is on unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable lets Entity Framework substitute a lazy-loading proxy for this navigation.
    ''' </summary>
    <HistoryParent()>
    Public Overridable Property RndvMtCellList() As RndvMtCellList

    ''' <summary>
    ''' Text form is delegated entirely to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function tostring() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
#End Region
#Region "RndvAuListLang"

''' <summary>
''' Keyed by AU, VERSION, SEQ and LANG_ID. The single VALUE column carries the translated text.
''' </summary>
<HistoryTable(GetType(RndvAuHs)), HistoryDetails(GetType(RndvAuListHsDetails))>
Public Class RndvAuListLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity

    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvAuList
        End Get
    End Property

    <EntityKey(1)>
    Public Property AU As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property SEQ As Decimal

    <EntityKey(4)>
    Public Property LANG_ID As Decimal

    ''' <summary>
    ''' Implements the interface Value directly, so no separate wrapper is needed as in the cell
    ''' list class.
    ''' </summary>
    Public Property VALUE As String Implements ILanguageEntityHasValue.Value

    'Optional Properties
    Private Property mWHAT As String
    ''' <summary>
    ''' Same guard as the other classes: after the ntv_db_saveCell description is stored, further
    ''' sets have no effect.
    ''' </summary>
    Public Overloads Property WHAT As String
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ''Never override my WHAT
            If mWHAT <> RnD.Common.Enums.What.ntv_db_saveCell.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String
    Public Property TR_SEQ As Decimal
    Public Property EV_SEQ As Decimal
    ''' <summary>
    ''' Defaults to True, as in the other language records.
    ''' </summary>
    Public Property EnableHistory As Boolean = True

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Marked as the history parent, and also what ParentEntity returns.
    ''' </summary>
    <HistoryParent()>
    Public Overridable Property RndvAuList() As RndvAuList

    Public Overrides Function tostring() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
#End Region


#Region "RndvPpLang"

''' <summary>
''' Implements plain ILanguageEntity rather than the value variant, because its text is split across
''' SHORT_DESC and DESCRIPTION instead of one Value. The nine-part key ends with LANG_ID after the
''' five string context keys.
''' </summary>
<HistoryTable(GetType(RndvPpHs)), HistoryDetails(GetType(RndvPpHsDetails))>
Public Class RndvPpLang
    Inherits BaseEntity
    Implements ILanguageEntity, IHasAuditableEntity

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPp
        End Get
    End Property

    <EntityKey(1)>
    Public Property PP As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property CONTEXT As Decimal

    ''' <summary>
    ''' The five CONTEXT_KEY parts are strings, unlike the other key parts, which are Decimal.
    ''' </summary>
    <EntityKey(4)>
    Public Property CONTEXT_KEY1 As String

    <EntityKey(5)>
    Public Property CONTEXT_KEY2 As String

    <EntityKey(6)>
    Public Property CONTEXT_KEY3 As String

    <EntityKey(7)>
    Public Property CONTEXT_KEY4 As String

    <EntityKey(8)>
    Public Property CONTEXT_KEY5 As String

    <EntityKey(9)>
    Public Property LANG_ID As Decimal

    Public Property SHORT_DESC As String

    ''' <summary>
    ''' Bracketed so the name is read as an identifier rather than a keyword.
    ''' </summary>
    Public Property [DESCRIPTION] As String


    'Optional Properties
    Private Property mWHAT As String
    Public Overloads Property WHAT As String
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ''Never override my WHAT
            If mWHAT <> RnD.Common.Enums.What.ntv_db_saveCell.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String
    Public Property TR_SEQ As Decimal
    Public Property EV_SEQ As Decimal
    Public Property EnableHistory As Boolean = True

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    <HistoryParent()>
    Public Overridable Property RndvPp() As RndvPp

    Public Overrides Function tostring() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
#End Region

#Region "RndvPpAuLang"

''' <summary>
''' Shares RndvPpHs as its history table with RndvPpLang but uses its own details type. Its
''' eleven-part key extends the RndvPpLang key prefix with AU and AUSEQ before LANG_ID.
''' </summary>
<HistoryTable(GetType(RndvPpHs)), HistoryDetails(GetType(RndvPpAuHsDetails))>
Public Class RndvPpAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity

    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPpAu
        End Get
    End Property

    <EntityKey(1)>
    Public Property PP As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property CONTEXT As Decimal

    <EntityKey(4)>
    Public Property CONTEXT_KEY1 As String

    <EntityKey(5)>
    Public Property CONTEXT_KEY2 As String

    <EntityKey(6)>
    Public Property CONTEXT_KEY3 As String

    <EntityKey(7)>
    Public Property CONTEXT_KEY4 As String

    <EntityKey(8)>
    Public Property CONTEXT_KEY5 As String

    ''' <summary>
    ''' AU and AUSEQ sit between the context keys and LANG_ID, so one context can hold text for
    ''' several AU entries per language.
    ''' </summary>
    <EntityKey(9)>
    Public Property AU As Decimal

    <EntityKey(10)>
    Public Property AUSEQ As Decimal

    <EntityKey(11)>
    Public Property LANG_ID As Decimal

    Public Property VALUE As String Implements ILanguageEntityHasValue.Value


    'Optional Properties
    Private Property mWHAT As String
    ''' <summary>
    ''' Later writes are ignored once the ntv_db_saveCell description is stored, matching the other
    ''' three classes.
    ''' </summary>
    Public Overloads Property WHAT As String
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ''Never override my WHAT
            If mWHAT <> RnD.Common.Enums.What.ntv_db_saveCell.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String
    Public Property TR_SEQ As Decimal
    Public Property EV_SEQ As Decimal
    Public Property EnableHistory As Boolean = True

    ''' <summary>
    ''' Returns the row itself as the audited object, while ParentEntity returns RndvPpAu.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    <HistoryParent()>
    Public Overridable Property RndvPpAu() As RndvPpAu

    ''' <summary>
    ''' Same delegation as the other classes, so string output depends only on
    ''' RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function tostring() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
#End Region
