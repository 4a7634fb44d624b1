' Holds a value for one WF and AU pair that can be localized and audited. Writes to VALUE go to a
' language-update delegate when one is set, and otherwise to VALUE_MAIN. VALUE_COMPUTED_TEMP keeps
' the last value written so the getter can return it while the delegate is set. Language rows are
' kept in RndvWfAuLang. The RndvAu parent supplies the format, the filtering parent and the parent
' language view, and its DEFAULT_VALUE is paired with this entity's localized VALUE. History is
' switched on when the entity is created.
<Attributes.HistoryTable(GetType(RndvWfHs))>
<Attributes.HistoryDetails(GetType(RndvWfAuHsDetails))>
Partial Public Class RndvWfAu : Inherits RnD.Model.EF.BaseEntity : Implements Common.Interfaces.IEventRules, Common.Interfaces.IFilterableEntity, Common.Interfaces.IHasLocalizableValue, Common.Interfaces.IAttributeEntity, Common.Interfaces.IHasOverridableLanguageEntity, Common.Interfaces.IHasParentLanguageEntity, Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IHasAttributeEntity(Of RndvAu)
    Public Sub New()
        ' VALUE_COMPUTED_TEMP starts from VALUE_COMPUTED so the delegate branch of the VALUE
        ' getter has a value before anything is assigned. The language collection starts empty, so
        ' AttachLanguageEntity can add to it without a null check.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        Me.RndvWfAuLang = New HashSet(Of RndvWfAuLang)
    End Sub
#Region "Custom Properties Additional"

#Region "IHasLanguageEntity"

    ''' <summary>
    ''' Filtering and the parent language view both resolve to RndvAu, which is Nothing when the
    ''' parent is not loaded.
    ''' </summary>
    Private ReadOnly Property ConfigurationalEntity As Common.Interfaces.IParentOfFilterableEntity Implements Common.Interfaces.IFilterableEntity.ConfigurationalEntity
        Get
            Return RndvAu
        End Get
    End Property

    Private ReadOnly Property ParentView() As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasParentLanguageEntity.ParentView
        Get
            Return RndvAu
        End Get
    End Property

    Friend Property OverridableParentView As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasOverridableLanguageEntity.OverridableParentView
    Friend ReadOnly Property LocalizablePropertyNameMapping As System.Collections.Generic.Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) Implements Common.Interfaces.IHasOverridableLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The mapping is cached under the type name. VB evaluates the dictionary argument
            ' before the call, so a new dictionary is built on every access even when a cached
            ' entry already exists. It pairs the VALUE property of RndvWfAuLang with the
            ' DEFAULT_VALUE property of RndvAuLang.
            Return RnD.Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New System.Collections.Generic.Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) From {
                {GetType(RndvWfAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property

    Private Property VALUE_COMPUTED_TEMP As String

    Public Property [VALUE] As String Implements Common.Interfaces.IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' While a delegate is set, the getter returns the last value assigned, not VALUE_MAIN.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalised, so "  " is stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the "RndvWfAu" entry has no property named VALUE, or more than
                ' one.
                UpdateLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties.Item("RndvWfAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If

            ' The temporary value is updated on both branches, so the getter reflects the last
            ' write whichever path stored it.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            ' Format is empty until the parent is loaded.
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Whether this is set decides if VALUE reads and writes go through the language path or
    ''' through VALUE_MAIN.
    ''' </summary>
    <Attributes.IgnoreSerialization>
    Public Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As System.Collections.Generic.ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasOverridableLanguageEntity.LanguageView
        Get
            ' Returns a new list, so adding to the result leaves RndvWfAuLang unchanged.
            Return Me.RndvWfAuLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(ByVal aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored.
        If aLangEntity IsNot Nothing Then Me.RndvWfAuLang.Add(aLangEntity)
    End Sub

#End Region

#End Region

#Region "Custom Properties"

    Public Property WF As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID shares WF's backing field, so setting ROOT_PARENT_ID to 5 makes WF return 5
    ''' as well.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements Common.Interfaces.IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _WF
        End Get
        Set(value As Decimal)
            _WF = value
        End Set
    End Property

    Public Property AU As Decimal Implements Common.Interfaces.IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements Common.Interfaces.IAttributeEntity.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_MAIN As String
    <Obsolete>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Private _VALUE_COMPUTED As String
    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Keeps the value returned by VALUE on the delegate branch in step with
            ' VALUE_COMPUTED.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the auditor-name description, later assignments are ignored, which
            ' locks that marker in place.
            If Me.mWHAT <> Common.Enums.What.AUDITOR_NAME.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
#End Region

#Region "History"

    ''' <summary>
    ''' Set to True in the constructor.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own auditable record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Parent Objects"
    Public Overridable Property RndvWf As RndvWf
    Public Overridable Property RndvAu As RndvAu Implements Common.Interfaces.IHasAttributeEntity(Of RndvAu).RndvAu
#End Region

#Region "Child Objects"
    Public Overridable Property RndvWfAuLang As ICollection(Of RndvWfAuLang)
#End Region

    Public Overrides Function ToString() As String
        ' The text comes from RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
