Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.MetaData
Imports RnD.Common.Interfaces.Mappings
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports System.Linq.Expressions
Imports RnD.Model.EF.Extensions

<HistoryTable(GetType(RndvEnIiCompHs))>
<HistoryDetails(GetType(RndvEnIiCompHsDetails))>
Public Class RndvEnIiComp
    Inherits BaseEntity
    Implements IAuditable
    Implements IEventRules
    Implements IHasLanguageEntity
    Implements IHasAuditableEntity
    Implements IHasSequence

    ''' <summary>
    ''' The collections start empty so that entities can be added before the context loads them.
    ''' </summary>
    Public Sub New()
        Me.RndvEnIiCompLang = New HashSet(Of RndvEnIiCompLang)
        Me.RndvEnIiCompAl = New HashSet(Of RndvEnIiCompAl)
        Me.RndvEnIiCompAu = New HashSet(Of RndvEnIiCompAu)
    End Sub

    ' For merging 
    <IgnoreTrack>
    Public Property SHORT_DESC As String
        Get
            ' With a delegate, reads come from the computed (localized) value. Without one, they
            ' come from the main value.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' A blank or whitespace-only value is stored as Nothing.

            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            ' With a language delegate attached, the text goes to the language instance and
            ' SHORT_DESC_MAIN stays as it was. Single throws unless the metadata for RndvEnIiComp
            ' has exactly one SHORT_DESC entry.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvEnIiComp").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' This is always assigned, so the getter returns the new text at once when a delegate
            ' is attached.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' A blank or whitespace-only value is stored as Nothing.

            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            ' With a delegate attached, DESCRIPTION_MAIN stays as it was. Single throws unless the
            ' metadata has exactly one DESCRIPTION entry.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvEnIiComp").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' This is always assigned, so a read-back through DESCRIPTION matches the last value
            ' set.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' This returns a new list, so adding to it does not reach RndvEnIiCompLang. Use
            ' AttachLanguageEntity instead.
            Return RndvEnIiCompLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing entity is skipped without an error, and adding the same instance twice has no
        ' effect because the collection is a HashSet.
        If aLangEntity IsNot Nothing Then
            RndvEnIiCompLang.Add(aLangEntity)
        End If
    End Sub

    ''' <summary>
    ''' Unique identifier of the Product (possibly an IC or a variant) from which this is materializing
    ''' as part of the expanded Materials List of the product.
    ''' </summary>
    ''' <returns></returns>
    Public Property EN As Decimal
    Public Property IC As Decimal
    ' Unique identifier of the Node
    Public Property ICNODE As Decimal
    ' Unique identifier of the parent node
    Public Property IINODE As Decimal
    ''' <summary>
    ''' Conditioned Product from which this is materializing as part of an expanded bill of materials.
    ''' Can be a Variant in some cases (in which case searching for the product details should happen
    ''' against ALL products instead of REALS only)
    ''' </summary>
    ''' <returns></returns>
    Public Property CP As Decimal
    Public Property CP_VERSION As Decimal

    Private _SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' The setter is protected and the attribute makes callers get a warning. Values are meant to
    ''' be written through SHORT_DESC, which normalizes blanks and updates both fields.
    ''' </summary>
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String
    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property QUANTITY As Decimal?

    <EntityKey(12)>
    Public Property UNIQUE_ID As Decimal
    ' Own parent ID in case a node is being put inside another node (for backup point)
    Public Property PARENT_IDENTIFIER As Decimal?
    Public Property ORDER_NUMBER As Decimal?
    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The flag is persisted as its description text in LOG_HS_STR and parsed back on each read, so
    ''' the two properties never diverge.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the SNAPSHOT description it no longer changes, and later writes are
            ' silently ignored. A Nothing value compares unequal, so the first assignment always
            ' succeeds.
            If mWHAT <> Global.RnD.Common.Enums.What.SNAPSHOT.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Descriptions of specific activities
    ''' </summary>
    ''' <returns></returns>
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION


    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Enable or Disable history triggering for this table
    ''' </summary>
    ''' <returns></returns>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity is its own audit target, so history settings such as EnableHistory are read from
    ''' this instance.
    ''' </summary>
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    ' This is needed by the EF context
    Public Overridable Property RndvEnIi As RndvEnIi
    ' This is needed by the EF context
    Public Overridable Property RndvComp As RndvComp
    ' This is needed by the EF context
    Public Overridable Property RndvEnIiCompLang As ICollection(Of RndvEnIiCompLang)
    ' This is needed by the EF context
    Public Overridable Property RndvEnIiCompAl As ICollection(Of RndvEnIiCompAl)
    ' This is needed by the EF context
    Public Overridable Property RndvEnIiCompAu As ICollection(Of RndvEnIiCompAu)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' This class shares the same history table type as RndvEnIiComp, but its detail records use
''' RndvEnIiCompAuHsDetails.
''' </summary>
<HistoryTable(GetType(RndvEnIiCompHs))>
<HistoryDetails(GetType(RndvEnIiCompAuHsDetails))>
Public Class RndvEnIiCompAu
    Inherits BaseEntity
    Implements IEventRules
    Implements IHasLocalizableValue
    Implements IAttributeEntity
    Implements IHasAuditableEntity
    Implements IAuditable
    Implements IHasAttributeEntity(Of RndvAu)

    Public Sub New()
        Me.RndvEnIiCompAuLang = New HashSet(Of RndvEnIiCompAuLang)
    End Sub

    ''' <summary>
    ''' This initializer runs while the object is constructed, before any stored value is loaded, so
    ''' it always starts as Nothing. After that it changes only through the VALUE_COMPUTED setter.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED


    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            Return VALUE_MAIN
        End Get
        Set(ByVal value As String)
            ' Blank and whitespace-only values are stored as Nothing, so an empty value and a
            ' missing one look the same.
            If (String.IsNullOrWhiteSpace(value)) Then
                value = Nothing
            End If
            VALUE_MAIN = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' When RndvAu is not loaded, the format is an empty string rather than Nothing.
            If Me.RndvAu IsNot Nothing Then Return Me.RndvAu.FORMAT

            Return String.Empty
        End Get
    End Property

    ' Not properly implemented
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ' Not properly implemented
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvEnIiCompAuLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    ' Not properly implemented
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvEnIiCompAuLang.Add(aLangEntity)
        End If
    End Sub

    ' Not properly implemented
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID

    ''' <summary>
    ''' The enquiry component the attribute belongs to (RndvEnIiComp.UNIQUE_ID), as its history details record it.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal

    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_COMPUTED As String
    <Obsolete>
    Public Overloads Property VALUE_COMPUTED As String
        Get
            Return Me._VALUE_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            Me._VALUE_COMPUTED = value
            ' This keeps VALUE_COMPUTED_TEMP equal to the last computed value that was set.
            Me.VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Private _VALUE_MAIN As String
    <Obsolete>
    Public Overloads Property VALUE_MAIN As String
        Get
            Return Me._VALUE_MAIN
        End Get
        Protected Set(ByVal value As String)
            Me._VALUE_MAIN = value
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the SNAPSHOT description it no longer changes, and later writes are
            ' silently ignored.
            If mWHAT <> Global.RnD.Common.Enums.What.SNAPSHOT.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Descriptions of specific activities
    ''' </summary>
    ''' <returns></returns>
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION


    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Enable or Disable history triggering for this table
    ''' </summary>
    ''' <returns></returns>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    ' This is needed by the EF context
    Public Overridable Property RndvEnIiComp As RndvEnIiComp
    ' This is needed by the EF context
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    ' This is needed by the EF context
    Public Overridable Property RndvEnIiCompAuLang As ICollection(Of RndvEnIiCompAuLang)


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
