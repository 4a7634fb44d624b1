' Defines four per-language Entity Framework entities, each holding one language's text for a
' parent record reached through a navigation property. The first three share the RndvIeHs history
' table but name different detail types, and RndvIpLang uses RndvIpHs. Each class turns history on
' in its constructor and reports itself as its own auditable entity. Each maps the interface
' member LanguageId onto its LANG_ID column. Each keeps a WHAT audit marker whose setter stops
' accepting changes once the marker equals the What.NONE description. The Ie variants also expose
' a text value through ILanguageEntityHasValue, while RndvIpLang does not.
Imports System
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' Language row for an RndvIe parent, with text in SHORT_DESC, IEVALUE and DSP_TITLE; history goes
''' to RndvIeHs with RndvIeHsDetails as the detail type.
''' </summary>
<HistoryTable(GetType(RndvIeHs)), HistoryDetails(GetType(RndvIeHsDetails))>
Public Class RndvIeLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity, IAuditable

    ''' <summary>
    ''' History is on by default, so a new row is audited unless a caller clears EnableHistory after
    ''' construction.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub
    ''' <summary>
    ''' Alias for LANG_ID with no storage of its own, so setting LanguageId through the interface
    ''' and setting LANG_ID directly change the same value.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")> _
    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return Me.LANG_ID
        End Get
        Set(ByVal value As Decimal)
            Me.LANG_ID = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the loaded RndvIe navigation value, so it is Nothing when the parent has not been
    ''' attached or loaded.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvIe
        End Get
    End Property
    ''' <summary>
    ''' Public here, unlike the sibling classes, and backed by IEVALUE, so reads and writes through
    ''' the interface and through IEVALUE see the same string.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return Me.IEVALUE
        End Get
        Set(value As String)
            Me.IEVALUE = value
        End Set
    End Property
#Region "Primitive Properties"
    ''' <summary>
    ''' IE, VERSION and LANG_ID carry EntityKey ordinals 1 to 3, so a row is identified by parent,
    ''' version and language together.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
     EntityKey(1)>
    Public Property IE As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
     EntityKey(2)>
    Public Property VERSION As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
     EntityKey(3)>
    Public Property LANG_ID As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property SHORT_DESC As String
    ''' <summary>
    ''' Column behind the Value property; changing one changes the other.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property IEVALUE As String
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property DSP_TITLE As String

    ''' <summary>
    ''' Backing store for WHAT; it is Private, so every outside write passes through the guarded
    ''' setter below.
    ''' </summary>
    Private Property mWHAT As String

    ''' <summary>
    ''' The setter assigns only while the current value differs from the What.NONE description,
    ''' which makes that marker sticky. For example, if mWHAT already holds the NONE description and
    ''' a caller sets WHAT to any other text, the assignment is skipped and the getter still returns
    ''' the NONE description.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.NONE.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property


    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    ''' <summary>
    ''' TR_SEQ and EV_SEQ are plain stored values; nothing in this class assigns or checks them.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "History"

    ''' <summary>
    ''' Auto-property set to True by the constructor; it is part of IAuditable, so audit code reads
    ''' this flag per row.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The row is its own auditable entity, so audit processing records this language row rather
    ''' than its parent.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Navigation Properties"

    ''' <summary>
    ''' Declared Overridable so Entity Framework can supply a lazy-loading proxy; ParentEntity
    ''' depends on this value.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Overridable Property RndvIe As RndvIe

#End Region

    ''' <summary>
    ''' Delegates text formatting to RnDConnection.GetStringFunction, so every class here produces
    ''' its string the same way.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
''' <summary>
''' Language row for an RndvIeAu parent. It shares the RndvIeHs history table with RndvIeLang but
''' uses RndvIeAuHsDetails as its detail type.
''' </summary>
<HistoryTable(GetType(RndvIeHs)), HistoryDetails(GetType(RndvIeAuHsDetails))>
Public Class RndvIeAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity, IAuditable

    ''' <summary>
    ''' History is enabled by default, as in RndvIeLang.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")> _
    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return Me.LANG_ID
        End Get
        Set(ByVal value As Decimal)
            Me.LANG_ID = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until RndvIeAu is set or loaded.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
          System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvIeAu
        End Get
    End Property
    ''' <summary>
    ''' Private explicit implementation, so the text is reachable as Value only through an
    ''' ILanguageEntityHasValue reference; otherwise callers use the VALUE column.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
        System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Private Property ILanguageEntityHasValue_Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property
#Region "Primitive Properties"
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
       System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
       EntityKey(1)>
    Public Property IE As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
       System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
        EntityKey(2)>
    Public Property VERSION As Decimal
    ''' <summary>
    ''' Five key parts, IE, VERSION, AU, AUSEQ and LANG_ID, ordered 1 to 5, so one parent version
    ''' can hold several AU and AUSEQ entries per language.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
       System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
        EntityKey(3)>
    Public Property AU As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
       System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
        EntityKey(4)>
    Public Property AUSEQ As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
       System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
        EntityKey(5)>
    Public Property LANG_ID As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
       System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property VALUE As String

    Private Property mWHAT As String

    ''' <summary>
    ''' Same sticky guard as RndvIeLang.WHAT: once the NONE description is stored, later assignments
    ''' are ignored.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.NONE.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property



    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
       System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    ''' <summary>
    ''' Stored as given, with no logic in this class.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
       System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
       System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "History"

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns Me, so this row, not its RndvIeAu parent, is what gets audited.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Navigation Properties"

    ''' <summary>
    ''' Overridable for proxy support; ParentEntity returns this value.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Overridable Property RndvIeAu As RndvIeAu

#End Region

    ''' <summary>
    ''' Shares the formatter with the other classes in this file.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Language row for an RndvIeList parent; history uses RndvIeHs with RndvIeListHsDetails as the
''' detail type.
''' </summary>
<HistoryTable(GetType(RndvIeHs)), HistoryDetails(GetType(RndvIeListHsDetails))>
Public Class RndvIeListLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity, IAuditable

    ''' <summary>
    ''' Audit is on unless turned off after construction.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")> _
    Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return Me.LANG_ID
        End Get
        Set(ByVal value As Decimal)
            Me.LANG_ID = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the RndvIeList navigation value, which may be Nothing when it is not loaded.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvIeList
        End Get
    End Property
    ''' <summary>
    ''' Hidden interface implementation over VALUE, matching RndvIeAuLang.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Private Property ILanguageEntityHasValue_Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property
#Region "Primitive Properties"
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
           System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
           EntityKey(1)>
    Public Property IE As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
           System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
            EntityKey(2)>
    Public Property VERSION As Decimal
    ''' <summary>
    ''' SEQ sits between VERSION and LANG_ID as key ordinal 3, so each list entry of a parent
    ''' version has one row per language.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
           System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
            EntityKey(3)>
    Public Property SEQ As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
           System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
            EntityKey(4)>
    Public Property LANG_ID As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
           System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property VALUE As String

    Private Property mWHAT As String

    ''' <summary>
    ''' Ignores assignments once mWHAT equals the What.NONE description; any other current value,
    ''' including an unset one, lets the new value through.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.NONE.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
           System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
           System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
           System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "History"

    ''' <summary>
    ''' Set to True in the constructor and read by audit code through IAuditable.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Navigation Properties"

    ''' <summary>
    ''' Overridable navigation used by ParentEntity.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Overridable Property RndvIeList As RndvIeList

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class


''' <summary>
''' Language row for an RndvIp parent, audited into RndvIpHs with RndvIpHsDetails. It implements
''' ILanguageEntity only, so it has no single Value; its text is split across SHORT_DESC,
''' DESCRIPTION and DSP_TITLE.
''' </summary>
<HistoryTable(GetType(RndvIpHs)), HistoryDetails(GetType(RndvIpHsDetails))>
Public Class RndvIpLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity

''' <summary>
''' Turns history on for every new instance, matching the Ie classes.
''' </summary>
Public Sub New()
    EnableHistory = True
End Sub
''' <summary>
''' Alias for LANG_ID, so both names always hold the same number.
''' </summary>
<System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")> _
Public Property LanguageId() As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Get
        Return Me.LANG_ID
    End Get
    Set(ByVal value As Decimal)
        Me.LANG_ID = value
    End Set
End Property
''' <summary>
''' Nothing when the RndvIp navigation is not populated.
''' </summary>
<System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
    Get
        Return Me.RndvIp
    End Get
End Property
    ''' <summary>
    ''' Declared outside the History region here, but it holds the same per-row audit switch as in
    ''' the other classes.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

#Region "Primitive Properties"

    ''' <summary>
    ''' Key ordinals 1 to 3 on IP, VERSION and LANG_ID identify one language row per parent version.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
 EntityKey(1)>
    Public Property IP As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
EntityKey(2)>
    Public Property VERSION As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0"),
EntityKey(3)>
    Public Property LANG_ID As Decimal
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property SHORT_DESC As String
    ''' <summary>
    ''' Longer text column with no counterpart in the Ie classes; no interface exposes it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property DESCRIPTION As String
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property DSP_TITLE As String
    Private Property mWHAT As String
    ''' <summary>
    ''' Same guard as the other classes: writes are dropped once the current marker equals the
    ''' What.NONE description.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.NONE.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    ''' <summary>
    ''' TR_SEQ and EV_SEQ are plain stored values; nothing in this class assigns or checks them.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


    ''' <summary>
    ''' Self-reference, so audit code treats this language row as the audited object.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Navigation Properties"

    ''' <summary>
    ''' Overridable so Entity Framework can supply a lazy-loading proxy; ParentEntity returns this
    ''' value.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Entity.Design", "6.1.0.0")>
    Public Overridable Property RndvIp As RndvIp

#End Region
    ''' <summary>
    ''' Uses the same formatting routine as the other classes in this file.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
