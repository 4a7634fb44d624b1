' Holds one attribute value for an RT record, keyed by ROOT_PARENT_ID and VERSION, with audit,
' history and localization support. VALUE works in two modes. With no language delegate, it reads
' and writes VALUE_MAIN directly. Once UpdateLanguageInstanceDelegate is set, writes go through
' that delegate and reads come from a private cache. Localized rows live in RndvRtAuLang, and
' filtering and format come from the RndvAu navigation, while the language parent comes from the
' separately stored InternalRndvAu.
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.IOC
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvRtHs))>
<HistoryDetails(GetType(RndvRtAuHsDetails))>
Partial Public Class RndvRtAu
    Inherits BaseEntity
	Implements IHasInternalAttributeEntity(Of RndvAu)
	Implements IFilterableEntity, IHasLocalizableValue, IHasParentLanguageEntity, IEntity, IAuditable, IHasAuditableEntity

	Public Sub New()
        ' At this point _VALUE_COMPUTED has not been assigned, so the cache starts as Nothing; the
        ' protected VALUE_COMPUTED setter refreshes it when a value is loaded later.
        Me.VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        ' History recording is on by default; the class attributes name the history table and
        ' details types.
        EnableHistory = True
		Me.RndvRtAuLang = New HashSet(Of RndvRtAuLang)
	End Sub

	Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property


	Public Property RndvAuInternal As RndvAu
	''' <summary>
	''' This private interface member and the public RndvAuInternal auto-property share the backing
	''' field _RndvAuInternal, so both names read and write the same reference.
	''' </summary>
	Private Property InternalRndvAu As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu
		Get
			Return _RndvAuInternal
		End Get
		Set(value As RndvAu)
			_RndvAuInternal = value
		End Set
	End Property

	''' <summary>
	''' The parent comes from InternalRndvAu, not the RndvAu navigation, so it stays Nothing until
	''' RndvAuInternal is assigned.
	''' </summary>
	Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
		Get
			Return Me.InternalRndvAu
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Keyed by runtime type name, so the first mapping stored for that name is returned on
            ' later calls; it pairs the language row's VALUE with DEFAULT_VALUE on the attribute's
            ' language rows.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
                        {GetType(RndvRtAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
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
            ' In delegate mode VALUE_MAIN is not consulted; the cache holds the last value set or
            ' loaded.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If

        End Get
        Set(value As String)
            ' Empty or whitespace input such as "  " is stored as Nothing in either mode.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The lookup key is the class name, not the runtime type; Single throws if zero or
                ' several entries are named VALUE.
                Dim prop = LanguageMetadataCache.LocalizableProperties.Item(NameOf(RndvRtAu)) _
                                                   .Single(Function(x) x.Name = "VALUE")

                Me.UpdateLanguageInstanceDelegate.Invoke(prop, value, Me)
            Else
                VALUE_MAIN = value
            End If

            ' Set in both branches so the getter returns the value just written once a delegate is
            ' attached.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

	Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
		Get
			If Me.RndvAu Is Nothing Then
				Return String.Empty
			Else
				Return Me.RndvAu.FORMAT
			End If
		End Get
	End Property

	Public Property AddLanguageInstanceDelegate As AddLanguageInstance
	''' <summary>
	''' Shares _AddLanguageInstanceDelegate with the public property above, so assigning either
	''' switches VALUE into delegate mode.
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
			' A new list each call; changing it leaves RndvRtAuLang untouched.
			Return Me.RndvRtAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
		' Nothing is ignored; an entity of another type makes CType throw InvalidCastException.
		If aLangEntity IsNot Nothing Then Me.RndvRtAuLang.Add(CType(aLangEntity, RndvRtAuLang))
    End Sub

' The RT key column; ROOT_PARENT_ID is the same value under the attribute interface name.
Public Property RT As Decimal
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
            ' Keeps the VALUE cache in step with the stored computed value.
            _VALUE_COMPUTED = value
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
			' Once WHAT holds the description of What.Specifier, later assignments are ignored;
			' any other current value is replaced.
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

	Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
	Public Overridable Property RndvRt As RndvRt
	Public Overridable Property RndvRtAuLang As ICollection(Of RndvRtAuLang)


	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class
