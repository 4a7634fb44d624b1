' Holds one attribute value that ties an RndvSc row, keyed by SC and exposed again as
' ROOT_PARENT_ID, to an RndvAu attribute definition at a given AU_VERSION and AUSEQ. VALUE is the
' central member: without a language delegate it reads and writes VALUE_MAIN, and once
' AddLanguageInstanceDelegate is set, writes go through the delegate and reads come from a cached
' copy. Filtering, the language parent and the display format all resolve through RndvAu. WHAT,
' TR_SEQ, EV_SEQ and EnableHistory carry the audit data, and the class attributes point history at
' RndvScHs and RndvScAuHsDetails.
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes

<Attributes.ObjectType(Common.Enums.ObjectType.SampleAttribute, 49)>
<HistoryTable(GetType(RndvScHs))>
<HistoryDetails(GetType(RndvScAuHsDetails))>
Partial Public Class RndvScAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements Common.Interfaces.IHasAuditableEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IEntityWithComment
    Implements Common.Interfaces.IEventRules
    Implements Common.Interfaces.IFilterableEntity
    Implements Common.Interfaces.IUiSynchronizable
    Implements Common.Interfaces.IHasLocalizableValue
    Implements Common.Interfaces.IAttributeEntity
    Implements Common.Interfaces.IHasOverridableLanguageEntity

    Public Property WHY As String Implements Common.Interfaces.IEntityWithComment.WHY
    ''' <summary>
    ''' Filtering rules come from the attribute definition; this is Nothing while RndvAu is not set.
    ''' </summary>
    Private ReadOnly Property ConfigurationalEntity As Common.Interfaces.IParentOfFilterableEntity Implements Common.Interfaces.IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property
    ''' <summary>
    ''' The attribute definition serves as the language parent; LocalizablePropertyNameMapping pairs
    ''' its language properties with this entity's.
    ''' </summary>
    Private ReadOnly Property ParentView As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvAu
        End Get
    End Property
    Friend ReadOnly Property LocalizablePropertyNameMapping() As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Maps RndvScAuLang.VALUE to RndvAuLang.DEFAULT_VALUE, cached by runtime type name;
            ' the argument dictionary is rebuilt on every call but is only stored if no entry
            ' exists yet.
            Return Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
                {GetType(RndvScAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property

    ''' <summary>
    ''' Holds the most recent value written via VALUE or VALUE_COMPUTED; this is what VALUE returns
    ''' while a language delegate is attached.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

    Friend Property OverridableParentView As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasOverridableLanguageEntity.OverridableParentView
    ''' <summary>
    ''' Reads follow the delegate because the delegate path never writes VALUE_MAIN, leaving the
    ''' cached copy as the only current value.
    ''' </summary>
    Public Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.VALUE_COMPUTED_TEMP
            Else
                Return Me.VALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty or whitespace-only input becomes Nothing, for example "  " is stored as
            ' Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                With Me.UpdateLanguageInstanceDelegate
                    ' Looks up the VALUE PropertyInfo under the literal key "RndvScAu" and hands
                    ' it, the value and this entity to the delegate; Single throws unless exactly
                    ' one property named VALUE is listed.
                    .Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvScAu").Single(Function(x) x.Name = "VALUE"), value, Me)
                End With
            Else
                Me.VALUE_MAIN = value
            End If
            ' Kept current on both branches, so the getter with a delegate attached sees this
            ' write.
            Me.VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Takes the format from RndvAu, falling back to String.Empty when no definition is attached.
    ''' </summary>
    Private ReadOnly Property Format As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            If Me.RndvAu IsNot Nothing Then
                Return Me.RndvAu.FORMAT
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Selects the VALUE path for reads and writes alike; excluded from serialization.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Public name of the language delegate, set by callers that create a new attribute value.
    ''' </summary>
    <IgnoreSerialization>
    Public Property AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance
        Get
            Return UpdateLanguageInstanceDelegate
        End Get
        Set(value As Common.Interfaces.AddLanguageInstance)
            UpdateLanguageInstanceDelegate = value
        End Set
    End Property
    ''' <summary>
    ''' Returns a fresh list each time, so changes to it do not reach RndvScAuLang;
    ''' AttachLanguageEntity is the way to add rows.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvScAuLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Skips Nothing; other arguments are converted to RndvScAuLang when added, so a different
    ''' language entity type fails, and the default HashSet ignores an instance already present.
    ''' </summary>
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        If Not aLangEntity Is Nothing Then
            Me.RndvScAuLang.Add(aLangEntity)
        End If
    End Sub

    Public Property SC As Decimal
    ''' <summary>
    ''' Shares SC's backing field _SC, so ROOT_PARENT_ID and SC are always equal. It is the first
    ''' entity key part.
    ''' </summary>
    <EntityKey(1)> Public Property ROOT_PARENT_ID As Decimal Implements Common.Interfaces.IAttributeEntity.ROOT_PARENT_ID
        Get
            Return Me._SC
        End Get
        Set(value As Decimal)
            Me._SC = value
        End Set
    End Property

    Public Property AU As Decimal Implements Common.Interfaces.IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements Common.Interfaces.IAttributeEntity.AU_VERSION
    Public Property AUSEQ As Decimal Implements Common.Interfaces.IAttributeEntity.AUSEQ
    Private _VALUE_COMPUTED As String
    ''' <summary>
    ''' Setting it also refreshes VALUE_COMPUTED_TEMP, which keeps VALUE consistent when a delegate
    ''' is attached.
    ''' </summary>
    <Obsolete()> Public Property VALUE_COMPUTED As String
        Get
            Return Me._VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            Me._VALUE_COMPUTED = Value
            Me.VALUE_COMPUTED_TEMP = Value
        End Set
    End Property

    Private _VALUE_MAIN As String
    ''' <summary>
    ''' Used by VALUE only when no delegate is attached, and writable only from this class or
    ''' derived types.
    ''' </summary>
    <Obsolete()> Public Property VALUE_MAIN As String
        Get
            Return Me._VALUE_MAIN
        End Get
        Protected Set(value As String)
            Me._VALUE_MAIN = value
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(ByVal value As String)
            ' After WHAT takes the FromParent_ROUND_TRIP description, all further assignments are
            ' ignored, so it cannot be changed or cleared.
            If Me.mWHAT <> Common.Enums.What.FromParent_ROUND_TRIP.GetDescription() Then
                Me.mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History is enabled by default on every new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Returns this same entity, since it holds its own audit fields.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvSc As RndvSc
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    ''' <summary>
    ''' Initialised empty, so language rows can be attached and listed before anything is loaded.
    ''' </summary>
    Public Overridable Property RndvScAuLang As ICollection(Of RndvScAuLang) = New HashSet(Of RndvScAuLang)
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)

    End Function
End Class
