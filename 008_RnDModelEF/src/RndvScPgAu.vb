' Holds one attribute value keyed by ROOT_PARENT_ID (stored as SC), PG and PGNODE, with audit
' fields for history and a localizable VALUE. When no language delegate is attached, VALUE reads
' and writes VALUE_MAIN. When one is attached, writes are routed to the delegate and reads use a
' private cached copy. Translations are kept in RndvScPgAuLang and exposed through LanguageView
' and AttachLanguageEntity. The RndvAu definition acts as the parent language entity, and its
' DEFAULT_VALUE corresponds to the translated VALUE.
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
<RnD.Model.EF.Attributes.HistoryTable(GetType(RndvScPgHs))>
<RnD.Model.EF.Attributes.HistoryDetails(GetType(RndvScPgAuHsDetails))>
Partial Public Class RndvScPgAu
    Inherits BaseEntity
	Implements IHasAttributeEntity(Of RndvAu)
	Implements RnD.Common.History.IAuditable
	Implements IHasLocalizableValue
	Implements RnD.Common.Interfaces.IHasAuditableEntity
	Implements IAttributeEntity, IHasOverridableLanguageEntity, IHasParentLanguageEntity


	''' <summary>
	''' Starts the VALUE cache from VALUE_COMPUTED and enables history by default. The empty
	''' translation set lets attach and list calls work on a fresh instance.
	''' </summary>
	Public Sub New()
		VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        Me.EnableHistory = True
		Me.RndvScPgAuLang = New HashSet(Of RndvScPgAuLang)
	End Sub
#Region "Localization Properties"
    Public Property [WHY] As String

	''' <summary>
	''' The parent language entity is the linked definition, so it is Nothing whenever RndvAu is not
	''' set.
	''' </summary>
	Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
		Get
			Return [RndvAu]
		End Get
	End Property
	
	''' <summary>
	''' Pairs RndvScPgAuLang.VALUE with RndvAuLang.DEFAULT_VALUE. The pair is stored by runtime type
	''' name through GetOrAdd, so repeat calls for that name return the stored mapping.
	''' </summary>
	Friend ReadOnly Property LocalizablePropertyNameMapping As _
		Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) _
		Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
			   	New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From
				{
				  {
				      GetType(RndvScPgAuLang).GetProperty("VALUE"),
				      GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")
				  }
				})
        End Get
    End Property

	''' <summary>
	''' Value that the VALUE getter returns in delegate mode. It is kept current by both the VALUE
	''' and VALUE_COMPUTED setters, so it reflects whichever ran last.
	''' </summary>
	Private Property VALUE_COMPUTED_TEMP As String

	Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView
	
	Public Property [VALUE] As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' VALUE_MAIN is left untouched by delegate-mode writes, so this cache is the only
            ' source of the current value here.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            End If

            Return [VALUE_MAIN]

        End Get
        Set(value As String)
            ' Whitespace-only or empty input becomes Nothing before either branch runs, so "" and
            ' " " are both stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Passes the VALUE metadata, the value and this entity to the delegate rather than
                ' storing it locally. Single throws unless exactly one cached property for this
                ' type is named VALUE.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScPgAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                [VALUE_MAIN] = value
            End If
        	
        	' Keeps the cache current in both branches, so attaching a delegate later still reads
        	' back the last value set.
        	VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the definition's FORMAT, or an empty string when no RndvAu is linked.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If Me.RndvAu IsNot Nothing Then
                Return Me.RndvAu.FORMAT
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Uses the same backing field as UpdateLanguageInstanceDelegate, so a delegate assigned
    ''' through either name switches VALUE to delegate mode.
    ''' </summary>
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
    ''' <summary>
    ''' Private interface alias over _AddLanguageInstanceDelegate, skipped during serialization.
    ''' </summary>
    <RnD.Model.EF.Attributes.IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a fresh copy on each call; editing it leaves RndvScPgAuLang unchanged.
            Return Me.RndvScPgAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

	''' <summary>
	''' Skips Nothing; the CType cast throws an InvalidCastException for any entity that is not an
	''' RndvScPgAuLang.
	''' </summary>
	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvScPgAuLang.Add(CType(aLangEntity, RndvScPgAuLang))
        End If
    End Sub
#End Region
	''' <summary>
	''' ROOT_PARENT_ID reads and writes this property's field _SC, so the two properties always
	''' share one value.
	''' </summary>
	Public Property SC As Decimal
	''' <summary>
	''' Key part 1 of 3, followed by PG and then PGNODE.
	''' </summary>
	<RnD.Model.EF.Attributes.EntityKey(1)>  Property [ROOT_PARENT_ID] As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
    	Get
    		Return _SC
    	End Get
    	Set
    		_SC = Value
    	End Set
    End Property
	Private _PG As Decimal
	<RnD.Model.EF.Attributes.EntityKey(2)>  Property [PG] As Decimal
    	Get
    		Return _PG
    	End Get
    	Set
    		_PG = Value
    	End Set
    End Property
	Private _PGNODE As Decimal
	<RnD.Model.EF.Attributes.EntityKey(3)>  Property [PGNODE] As Decimal
    	Get
    		Return _PGNODE
    	End Get
    	Set
    		_PGNODE = Value
    	End Set
    End Property
	Public Property [AU] As Decimal Implements IAttributeEntityBase.AU
	Public Property [AU_VERSION] As Decimal Implements IAttributeEntityBase.AU_VERSION
	Public Property [AUSEQ] As Decimal Implements RnD.Common.Interfaces.IAttributeEntity.AUSEQ
	Private _VALUE_COMPUTED As String
	''' <summary>
	''' Its setter also copies into the VALUE cache, so a computed value assigned here is what VALUE
	''' returns in delegate mode.
	''' </summary>
	<Obsolete>  Property [VALUE_COMPUTED] As String
    	Get
    		Return _VALUE_COMPUTED
    	End Get
    	Protected Set
    		_VALUE_COMPUTED = Value
    		VALUE_COMPUTED_TEMP = Value
    	End Set
    End Property
	Private _VALUE_MAIN As String
	''' <summary>
	''' Plain storage used by VALUE when no delegate is attached; outside code sets it through VALUE
	''' because this setter is protected.
	''' </summary>
	<Obsolete>  Property [VALUE_MAIN] As String
    	Get
    		Return _VALUE_MAIN
    	End Get
    	Protected Set
    		_VALUE_MAIN = Value
    	End Set
    End Property

    Private Property [mWHAT] As String

    Property [WHAT] As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return Me.[mWHAT]
        End Get
        Set(value As String)
            ' After the TRANSLATE description has been stored, later assignments are skipped, so
            ' the marker cannot be overwritten.
            If Not Me.[mWHAT] = Common.Enums.What.TRANSLATE.GetDescription() Then
                Me.[mWHAT] = value
            End If
        End Set
    End Property
	Public Property [WHAT_DESCRIPTION] As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION
	Public Property [TR_SEQ] As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
	Public Property [EV_SEQ] As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements RnD.Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Audit data lives on the entity itself, so it returns Me.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

	Public Overridable Property [RndvAu] As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
	Public Overridable Property [RndvScPgAuLang] As ICollection(Of RndvScPgAuLang)

    ''' <summary>
    ''' The string form comes from RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function toString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
