' Defines five EF entity classes that hold per-language text for a parent record, one row per
' parent key and language. Each class is keyed by its parent's identifier plus LANG_ID, exposes
' LANG_ID again through LanguageId, and reaches its parent through an overridable navigation
' property that ParentEntity returns as IAuditable. All five share the same audit surface: a
' persisted WHAT action code that stops changing once it holds the Insert description, and
' unmapped sequence and history fields that live only in memory. ToString in each class hands the
' instance to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations.Schema

Imports RnD.Common.History
Imports System.Data.Entity.ModelConfiguration
Imports System.Data.Entity
Imports RnD.Common.DTO

Imports RnD.Model.EF.Attributes
Imports z.EntityFramework.Extensions


''' <summary>
''' The two attributes name the history header and detail types tied to this class; each of the
''' other classes pairs itself with its own Hs and HsDetails types in the same way.
''' </summary>
<HistoryTable(GetType(RndvEnHs))>
<HistoryDetails(GetType(RndvEnHsDetails))>
Public Class RndvEnLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity


    ''' <summary>
    ''' EN and LANG_ID form the composite key, and the EntityKey argument gives each part's
    ''' position: EN first, LANG_ID second.
    ''' </summary>
    <EntityKey(1)>
    Public Property EN As Decimal



    <EntityKey(2)>
    Public Property LANG_ID As Decimal

    ''' <summary>
    ''' Alias over LANG_ID for code that works through ILanguageEntity; both properties touch the
    ''' same stored value, so setting LanguageId to 2 makes LANG_ID 2.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public Property DESCRIPTION As String

    ''' <summary>
    ''' Backing store for WHAT, kept private so callers can only change it through the guarded
    ''' setter below.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the action is the Insert description it is locked: a row marked Insert and
            ' later assigned an update value keeps Insert rather than taking the later value.
            ' Nothing in the class clears the lock, so it is one-way for the life of the instance.
            If mWHAT <> RnD.Common.Enums.What.Insert.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' WHAT_DESCRIPTION, TR_SEQ and EV_SEQ carry NotMapped, so they have no column and are not
    ''' restored when the entity is reloaded; code that needs them must fill them again.
    ''' </summary>
    <NotMapped()>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION



    <NotMapped()>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ


    <NotMapped()>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is on by default for every new instance. Setting it to False opts out only that
    ''' object, and the flag is not persisted either.
    ''' </summary>
    <NotMapped()>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the navigation property, so it is Nothing until the parent has been assigned or
    ''' loaded. Because the navigation is Overridable, EF can lazy-load it on first access through a
    ''' proxy.
    ''' </summary>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvEn
        End Get
    End Property

    ''' <summary>
    ''' The entity is its own auditable object, so audit code that goes through IHasAuditableEntity
    ''' receives this same row rather than its parent.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvEn As RndvEn


    ''' <summary>
    ''' The text form is produced outside the class by RnDConnection.GetStringFunction, which
    ''' receives the whole instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class


''' <summary>
''' Same pattern as RndvEnLang, but tied to RndvComp and its history types, and adding SHORT_DESC
''' beside DESCRIPTION.
''' </summary>
<HistoryTable(GetType(RndvCompHs))>
<HistoryDetails(GetType(RndvCompHsDetails))>
Public Class RndvCompLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity


    <EntityKey(1)>
    Public Property CP As Decimal


    <EntityKey(2)>
    Public Property VERSION As Decimal


    ''' <summary>
    ''' This is the only class here with a three-part key: CP, then VERSION, then LANG_ID. Each
    ''' version keeps its own set of language rows, so two rows that differ only in VERSION are
    ''' distinct.
    ''' </summary>
    <EntityKey(3)>
    Public Property LANG_ID As Decimal

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public Property SHORT_DESC As String

    Public Property DESCRIPTION As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Same one-way lock as in RndvEnLang: after the Insert description is stored, later
            ' assignments are dropped silently, with no error raised.
            If mWHAT <> RnD.Common.Enums.What.Insert.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property


    <NotMapped()>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION



    <NotMapped()>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ


    <NotMapped()>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    <NotMapped()>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' ParentEntity follows RndvComp and, like the other classes, returns Nothing when that
    ''' navigation is not set.
    ''' </summary>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvComp
        End Get
    End Property

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvComp As RndvComp


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class


''' <summary>
''' Language rows for RndvAl, keyed by AL then LANG_ID, with both short and long descriptions.
''' </summary>
<HistoryTable(GetType(RndvAlHs))>
<HistoryDetails(GetType(RndvAlHsDetails))>
Public Class RndvAlLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity


    <EntityKey(1)>
    Public Property AL As Decimal


    <EntityKey(2)>
    Public Property LANG_ID As Decimal

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public Property SHORT_DESC As String

    Public Property DESCRIPTION As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.Insert.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property


    <NotMapped()>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION



    <NotMapped()>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ


    <NotMapped()>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    <NotMapped()>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvAl
        End Get
    End Property

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvAl As RndvAl


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class


''' <summary>
''' Language rows for RndvReg, keyed by REG then LANG_ID; its audit members behave exactly as in the
''' classes above.
''' </summary>
<HistoryTable(GetType(RndvRegHs))>
<HistoryDetails(GetType(RndvRegHsDetails))>
Public Class RndvRegLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity


    <EntityKey(1)>
    Public Property REG As Decimal


    <EntityKey(2)>
    Public Property LANG_ID As Decimal

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public Property SHORT_DESC As String

    Public Property DESCRIPTION As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.Insert.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property


    <NotMapped()>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION



    <NotMapped()>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ


    <NotMapped()>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    <NotMapped()>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvReg
        End Get
    End Property

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvReg As RndvReg


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class


''' <summary>
''' Language rows for RndvSyn, keyed by SY then LANG_ID, with its own history header and detail
''' types.
''' </summary>
<HistoryTable(GetType(RndvSynHs))>
<HistoryDetails(GetType(RndvSynHsDetails))>
Public Class RndvSynLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity


    <EntityKey(1)>
    Public Property SY As Decimal


    <EntityKey(2)>
    Public Property LANG_ID As Decimal

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public Property SHORT_DESC As String

    Public Property DESCRIPTION As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.Insert.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property


    <NotMapped()>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION



    <NotMapped()>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ


    <NotMapped()>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    <NotMapped()>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvSyn
        End Get
    End Property

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Navigation to the owning RndvSyn, returned by ParentEntity so audit code that reaches a
    ''' language row can move up to its parent.
    ''' </summary>
    Public Overridable Property RndvSyn As RndvSyn


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
