' Holds one attribute value for an ST record, keyed by ROOT_PARENT_ID and VERSION, with audit,
' history and localization support, and it is referenced by RndvPtCellStAu rows. VALUE has two
' modes chosen by whether a language delegate is attached. Without one, it uses VALUE_MAIN. With
' one, writes go through UpdateLanguageInstanceDelegate and reads return a private cache that
' every write and VALUE_COMPUTED load keeps current. RndvStAuLang holds the localized rows, RndvAu
' supplies filtering and format, and InternalRndvAu serves as the language parent.
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.IOC
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvStHs))>
<HistoryDetails(GetType(RndvStAuHsDetails))>
Partial Public Class RndvStAu
    Inherits BaseEntity
	Implements IHasInternalAttributeEntity(Of RndvAu)
	Implements IFilterableEntity, IHasLocalizableValue, IHasParentLanguageEntity, IEntity, IAuditable, IHasAuditableEntity

	Public Sub New()
        ' _VALUE_COMPUTED is still unassigned here, so the cache begins as Nothing until the
        ' protected VALUE_COMPUTED setter runs.
        Me.VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        ' Each new instance records history unless this flag is cleared; the class attributes
        ' select the history table and details types.
        EnableHistory = True
		Me.RndvPtCellStAu = New HashSet(Of RndvPtCellStAu)
		' Both child collections start empty so Add works before any load.
		Me.RndvStAuLang = New HashSet(Of RndvStAuLang)
	End Sub

	Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property


	Public Property RndvAuInternal As RndvAu
	''' <summary>
	''' Backed by the same _RndvAuInternal field as the public RndvAuInternal auto-property, so the
	''' two names always agree.
	''' </summary>
	Private Property InternalRndvAu As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu
		Get
			Return _RndvAuInternal
		End Get
		Set(value As RndvAu)
			_RndvAuInternal = value
		End Set
	End Property

	Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
		Get
			' This uses InternalRndvAu rather than the RndvAu navigation, so loading RndvAu alone
			' leaves the parent Nothing.
			Return Me.InternalRndvAu
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The first dictionary stored under the runtime type name is reused afterwards; it
            ' maps RndvStAuLang.VALUE to RndvAuLang.DEFAULT_VALUE.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
                        {GetType(RndvStAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                    })
            End Get
    End Property

    Private Property VALUE_COMPUTED_TEMP As String

    ''' <summary>
    ''' Name of Friendly Unique Value
    ''' </summary>
    '''<remarks>Mapped with AU.LV.VALUE</remarks>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' In delegate mode reads return the cache, not VALUE_MAIN.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If

        End Get
        Set(value As String)
            ' Blank input such as "" or "   " becomes Nothing before either branch runs.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Keyed by the class name via NameOf; Single throws unless exactly one cached
                ' property is named VALUE.
                Dim prop = LanguageMetadataCache.LocalizableProperties.Item(NameOf(RndvStAu)) _
                                                   .Single(Function(x) x.Name = "VALUE")

                Me.UpdateLanguageInstanceDelegate.Invoke(prop, value, Me)
            Else
                VALUE_MAIN = value
            End If

            ' Written on both paths, so a read right after a write in delegate mode returns what
            ' was set.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

	Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
		Get
			If Me.RndvAu Is Nothing Then
				' An empty string, not Nothing, when the attribute navigation is missing.
				Return String.Empty
			Else
				Return Me.RndvAu.FORMAT
			End If
		End Get
	End Property

	Public Property AddLanguageInstanceDelegate As AddLanguageInstance
	''' <summary>
	''' Not serialized, and it shares _AddLanguageInstanceDelegate with the public
	''' AddLanguageInstanceDelegate, so setting either enables delegate mode for VALUE.
	''' </summary>
	<IgnoreSerialization>
	Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
		Get
			Return _AddLanguageInstanceDelegate
		End Get
		Set(value As AddLanguageInstance)
			_AddLanguageInstanceDelegate = value
		End Set
	End Property

	Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasParentLanguageEntity.LanguageView
		Get
			' Builds a fresh list on each read; edits to it do not reach RndvStAuLang.
			Return Me.RndvStAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
		' A Nothing argument is skipped; a language entity that is not RndvStAuLang makes CType
		' throw InvalidCastException.
		If aLangEntity IsNot Nothing Then Me.RndvStAuLang.Add(CType(aLangEntity, RndvStAuLang))
    End Sub

' The ST key column; ROOT_PARENT_ID is the same value under the attribute interface name.
Public Property ST As Decimal
    Get
        Return ROOT_PARENT_ID
    End Get
    Set(value As Decimal)
        ROOT_PARENT_ID = value
    End Set
End Property
	<EntityKey(1)>
Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
	<EntityKey(2)>
Public Property [VERSION] As Decimal
	Public Property AU As Decimal Implements IAttributeEntityBase.AU
	Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
	Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ



    Private _VALUE_COMPUTED As String
    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Refreshing the cache here makes a loaded computed value visible through VALUE in
            ' delegate mode.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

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


	Private Property mWHAT As String
	Public Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' After WHAT is set to the What.Specifier description it no longer changes; from any
			' other value the assignment goes through.
			If Not mWHAT = EnumExtensions.GetDescription(RnD.Common.Enums.What.Specifier) Then
				mWHAT = value
			End If
		End Set
	End Property
	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


	Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

	ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	Public Overridable Property RndvPtCellStAu As ICollection(Of RndvPtCellStAu)
	Public Overridable Property RndvSt As RndvSt
	Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
	Public Overridable Property RndvStAuLang As ICollection(Of RndvStAuLang)


	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class
