' Models one row with a composite key of seven decimals plus REANALYSIS, along with its execution,
' equipment, lifecycle and flag columns. DESCRIPTION and VALUE_S are localizable: while a language
' delegate is attached, reads come from the computed copies and writes go through the delegate;
' otherwise both use the _MAIN columns. Flag-like columns are persisted as strings in obsolete
' _STR properties, and typed wrappers convert them through EdmFunctions on each read and write.
' The parent language view is the RndvScMe navigation, and the cached property mapping ties this
' entity's language DESCRIPTION to the parent's.
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' Base entity behaviour comes from BaseEntity; the interfaces expose language, lifecycle,
''' execution-date, deactivation and last-comment handling to shared code.
''' </summary>
Public Class RndvRScMe
Inherits BaseEntity
Implements RnD.Common.Interfaces.IEventRules, IHasLanguageEntity, IHasParentLanguageEntity, IEntityWithLifecycle, IEntityWithExecDates, IDeactivatableEntity, IEntityWithLastComment


	Public Sub New()
		' Field initializers run before this body and _VALUE_S_COMPUTED has none, so TEMP starts
		' as Nothing; later assignments to VALUE_S_COMPUTED keep TEMP in step through that
		' property's setter.
		VALUE_S_COMPUTED_TEMP = VALUE_S_COMPUTED
    ' The collection must exist before AttachLanguageEntity or LanguageView touch it, otherwise
    ' both would fail on Nothing.
    Me.RndvRScMeLang = New HashSet(Of RndvRScMeLang)
    End Sub

#Region "IHasParentLanguageEntity"

    ''' <summary>
    ''' Language lookups fall back to the parent row through this property, which is simply the
    ''' RndvScMe navigation as it currently stands.
    ''' </summary>
    Private ReadOnly Property ParentView() As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvScMe
        End Get
    End Property

#End Region

#Region "IHasLanguageEntity"

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The cache key is the runtime type name, so a derived type gets its own entry. Only
            ' DESCRIPTION is mapped to the parent; VALUE_S has no parent counterpart. The
            ' dictionary argument is built on every call, even when the key is already cached.
            Return Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
                        {
                        GetType(RndvRScMeLang).GetProperty("DESCRIPTION"),
                        GetType(RndvScMeLang).GetProperty("DESCRIPTION")
                        }
                    })
        End Get
    End Property

    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            ' The attached delegate decides the mode: with it, the language-instance value is
            ' returned; without it, the main column is.
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DESCRIPTION_COMPUTED
            Else
                Return Me.DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalised, so "" or "   " is stored as Nothing in every branch
            ' below.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the cache holds exactly one localizable property named
                ' DESCRIPTION for RndvRScMe; the delegate receives that property, the cleaned
                ' value and this entity as owner.
                Me.AddLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvRScMe)).Single(Function(x) x.Name = NameOf(DESCRIPTION)), value, Me)
            Else
                Me.DESCRIPTION_MAIN = value
            End If
            'just to keep value on language instance
            Me.DESCRIPTION_COMPUTED = value
        End Set
    End Property


    'in some cases there is problem with local variable - its value is deleted eventually even length check is done for partial entity
    Private Property VALUE_S_COMPUTED_TEMP As String

    ''' <summary>
    ''' In language mode the getter reads VALUE_S_COMPUTED_TEMP rather than VALUE_S_COMPUTED; TEMP
    ''' is written both here and by the VALUE_S_COMPUTED setter, so either path leaves it current.
    ''' </summary>
    <IgnoreTrack>
	Public Property VALUE_S As String
		Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return Me.VALUE_S_COMPUTED_TEMP
            Else
                Return Me.VALUE_S_MAIN
            End If
		End Get
		Set(value As String)
            ' Same normalisation as DESCRIPTION: whitespace-only input becomes Nothing before it
            ' is routed anywhere.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Fails with an exception if the cache does not list exactly one VALUE_S property
                ' for this type.
                Me.AddLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvRScMe)).Single(Function(x) x.Name = NameOf(VALUE_S)), value, Me)
            Else
                Me.VALUE_S_MAIN = value
            End If
            'just to keep value on language instance
            Me.VALUE_S_COMPUTED_TEMP = value
        End Set
	End Property

    ''' <summary>
    ''' Set through the interface's UpdateLanguageInstanceDelegate member and excluded from
    ''' serialization; its presence alone switches DESCRIPTION and VALUE_S between language and main
    ''' storage.
    ''' </summary>
    <IgnoreSerialization()>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a fresh list on each call, so adding to or removing from the result does not
            ' change RndvRScMeLang; use AttachLanguageEntity to add.
            Return Me.RndvRScMeLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is silently ignored. The argument is converted implicitly to RndvRScMeLang, so
        ' any other ILanguageEntity implementation fails at runtime with an invalid cast.
        If aLangEntity IsNot Nothing Then Me.RndvRScMeLang.Add(aLangEntity)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' EntityKeyAttribute numbers fix the key order SC, PG, PGNODE, PA, PANODE, ME, MENODE, with
    ''' REANALYSIS further down at position 39.
    ''' </summary>
    <EntityKeyAttribute(1)>
    Public Property SC As Decimal
    <EntityKeyAttribute(2)>
    Public Property PG As Decimal
	<EntityKeyAttribute(3)>
	Public Property PGNODE As Decimal
    <EntityKeyAttribute(4)>
    Public Property PA As Decimal
	<EntityKeyAttribute(5)>
	Public Property PANODE As Decimal
    ''' <summary>
    ''' Brackets are required because ME collides with the Visual Basic keyword Me.
    ''' </summary>
    <EntityKeyAttribute(6)>
    Public Property [ME] As Decimal
	<EntityKeyAttribute(7)>
	Public Property MENODE As Decimal
	Public Property MT_VERSION As Nullable(Of Decimal)

	''' <summary>
	''' Backing fields for the obsolete string properties below, whose setters are protected so
	''' outside code writes through the typed wrappers instead.
	''' </summary>
	Private _DESCRIPTION_COMPUTED As String
	Private _DESCRIPTION_MAIN As String
	Private _VALUE_S_COMPUTED As String
	Private _VALUE_S_MAIN As String
	Private _ME_RESULT_EDITABLE_STR As String
	Private _MANUALLY_ENTERED_STR As String
	Private _ALLOW_ADD_STR As String
	Private _MANUALLY_ADDED_STR As String
	Private _DELAY_UNIT_STR As String
	Private _CALIBRATION_STR As String
	Private _CONFIRM_COMPLETE_STR As String
	Private _AUTORECALC_STR As String
	Private _LOG_HS_STR As String
	Private _ALLOW_MODIFY_STR As String
	Private _ACTIVE_STR As String
	
	''' <summary>
	''' Holds the language-instance DESCRIPTION; it is written by the DESCRIPTION setter in both
	''' modes.
	''' </summary>
	<Obsolete>
	Public Property DESCRIPTION_COMPUTED As String
		Get
			Return Me._DESCRIPTION_COMPUTED
		End Get
		Protected Set(value As String)
			Me._DESCRIPTION_COMPUTED = value
		End Set
	End Property
	
	<Obsolete>
	Public Property DESCRIPTION_MAIN As String
		Get
			Return Me._DESCRIPTION_MAIN
		End Get
		Protected Set(value As String)
			Me._DESCRIPTION_MAIN = value
		End Set
	End Property
	Public Property VALUE_F As Nullable(Of Double)
	
	<Obsolete>
	Public Property VALUE_S_COMPUTED As String
		Get
			Return Me._VALUE_S_COMPUTED
		End Get
		Protected Set(value As String)
			Me._VALUE_S_COMPUTED = value
			' Mirrors every assignment into TEMP, so a value set here is what VALUE_S returns in
			' language mode.
			Me.VALUE_S_COMPUTED_TEMP = value
		End Set
	End Property
	
	<Obsolete>
	Public Property VALUE_S_MAIN As String
		Get
			Return Me._VALUE_S_MAIN
		End Get
		Protected Set(value As String)
			Me._VALUE_S_MAIN = value
		End Set
	End Property
	Public Property UNIT As String
	
	''' <summary>
	''' Execution start and end are exposed to shared code through IEntityWithExecDates.
	''' </summary>
	Public Property EXEC_START_DATE As Nullable(Of DateTimeOffset) Implements IEntityWithExecDates.EXEC_START_DATE
	Public Property EXEC_END_DATE As Nullable(Of DateTimeOffset) Implements IEntityWithExecDates.EXEC_END_DATE
	Public Property EXECUTOR As Nullable(Of Decimal)
	Public Property EQ As Nullable(Of Decimal)
	Public Property EQ_VERSION As Nullable(Of Decimal)
	Public Property PLANNED_EXECUTOR As Nullable(Of Decimal)
	Public Property PLANNED_EQ As Nullable(Of Decimal)
	Public Property PLANNED_EQ_VERSION As Nullable(Of Decimal)
	Public Property ASSIGN_DATE As Nullable(Of DateTimeOffset)
	Public Property ASSIGNED_BY As Nullable(Of Decimal)
	Public Property DELAY As Decimal
	Public Property FORMAT As String
	Public Property ACCURACY As Nullable(Of Double)
	Public Property REAL_COST As String
	Public Property REAL_TIME As String

	<Obsolete>
	Public Property ME_RESULT_EDITABLE_STR As String
		Get
			Return Me._ME_RESULT_EDITABLE_STR
		End Get
		Protected Set(value As String)
			Me._ME_RESULT_EDITABLE_STR = value
		End Set
	End Property
	''' <summary>
	''' Each read parses the stored string with ConvertNullableBool, and each write stores
	''' value.GetDescription(); a round trip works only while these two agree on the text of each
	''' NullableBool member.
	''' </summary>
	Public Property ME_RESULT_EDITABLE As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(Me.ME_RESULT_EDITABLE_STR)
		End Get
		Set(value As NullableBool)
			Me.ME_RESULT_EDITABLE_STR = value.GetDescription()
		End Set
	End Property
	Public Property NEXT_CELL As Nullable(Of Decimal)
    Public Property SOP As String
    Public Property SOP_VERSION As Nullable(Of Decimal)
	Public Property PLAUS_LOW As Nullable(Of Double)
	Public Property PLAUS_HIGH As Nullable(Of Double)
	Public Property WINSIZE_X As Decimal
	Public Property WINSIZE_Y As Decimal
    ''' <summary>
    ''' REANALYSIS belongs to the composite key, so two rows that differ only in this value are
    ''' distinct entities.
    ''' </summary>
    <EntityKeyAttribute(39)>
    Public Property REANALYSIS As Decimal
	Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
	Public Property ME_CLASS As String
	Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
	Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
	Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

	<Obsolete>
	Public Property MANUALLY_ENTERED_STR As String
		Get
			Return Me._MANUALLY_ENTERED_STR
		End Get
		Protected Set(value As String)
			Me._MANUALLY_ENTERED_STR = value
		End Set
	End Property
	''' <summary>
	''' Same string-backed NullableBool pattern as ME_RESULT_EDITABLE, stored in
	''' MANUALLY_ENTERED_STR.
	''' </summary>
	Public Property MANUALLY_ENTERED As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(Me.MANUALLY_ENTERED_STR)
		End Get
		Set(value As NullableBool)
			Me.MANUALLY_ENTERED_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property ALLOW_ADD_STR As String
		Get
			Return Me._ALLOW_ADD_STR
		End Get
		Protected Set(value As String)
			Me._ALLOW_ADD_STR = value
		End Set
	End Property
	Public Property ALLOW_ADD As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(Me.ALLOW_ADD_STR)
		End Get
		Set(value As NullableBool)
			Me.ALLOW_ADD_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property MANUALLY_ADDED_STR As String
		Get
			Return Me._MANUALLY_ADDED_STR
		End Get
		Protected Set(value As String)
			Me._MANUALLY_ADDED_STR = value
		End Set
	End Property
	Public Property MANUALLY_ADDED As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(Me.MANUALLY_ADDED_STR)
		End Get
		Set(value As NullableBool)
			Me.MANUALLY_ADDED_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property DELAY_UNIT_STR As String
		Get
			Return Me._DELAY_UNIT_STR
		End Get
		Protected Set(value As String)
			Me._DELAY_UNIT_STR = value
		End Set
	End Property
	''' <summary>
	''' Uses ConvertDelayUnit rather than the NullableBool converter; the enum's description text is
	''' what gets persisted in DELAY_UNIT_STR.
	''' </summary>
	Public Property DELAY_UNIT As DelayUnit
		Get
			Return EdmFunctions.ConvertDelayUnit(Me.DELAY_UNIT_STR)
		End Get
		Set(value As DelayUnit)
			Me.DELAY_UNIT_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property CALIBRATION_STR As String
		Get
			Return Me._CALIBRATION_STR
		End Get
		Protected Set(value As String)
			Me._CALIBRATION_STR = value
		End Set
	End Property
	Public Property CALIBRATION As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(Me.CALIBRATION_STR)
		End Get
		Set(value As NullableBool)
			Me.CALIBRATION_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property CONFIRM_COMPLETE_STR As String
		Get
			Return Me._CONFIRM_COMPLETE_STR
		End Get
		Protected Set(value As String)
			Me._CONFIRM_COMPLETE_STR = value
		End Set
	End Property
	Public Property CONFIRM_COMPLETE As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(Me.CONFIRM_COMPLETE_STR)
		End Get
		Set(value As NullableBool)
			Me.CONFIRM_COMPLETE_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property AUTORECALC_STR As String
		Get
			Return Me._AUTORECALC_STR
		End Get
		Protected Set(value As String)
			Me._AUTORECALC_STR = value
		End Set
	End Property
	Public Property AUTORECALC As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(Me.AUTORECALC_STR)
		End Get
		Set(value As NullableBool)
			Me.AUTORECALC_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property LOG_HS_STR As String
		Get
			Return Me._LOG_HS_STR
		End Get
		Protected Set(value As String)
			Me._LOG_HS_STR = value
		End Set
	End Property
	Public Property LOG_HS As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
		End Get
		Set(value As NullableBool)
			Me.LOG_HS_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property ALLOW_MODIFY_STR As String
		Get
			Return Me._ALLOW_MODIFY_STR
		End Get
		Protected Set(value As String)
			Me._ALLOW_MODIFY_STR = value
		End Set
	End Property
	''' <summary>
	''' Also serves IEntityWithLifecycle, so lifecycle code reads and writes modification permission
	''' through this conversion.
	''' </summary>
	Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
		Get
			Return EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
		End Get
		Set(value As AllowModify)
			Me.ALLOW_MODIFY_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property ACTIVE_STR As String
		Get
			Return Me._ACTIVE_STR
		End Get
		Protected Set(value As String)
			Me._ACTIVE_STR = value
		End Set
	End Property
	''' <summary>
	''' IDeactivatableEntity.Active maps here, so deactivation logic reads the converted ACTIVE_STR
	''' value.
	''' </summary>
	Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.Active
		Get
			Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
		End Get
		Set(value As NullableBool)
			Me.ACTIVE_STR = value.GetDescription()
		End Set
	End Property


	''' <summary>
	''' Created lazily on first access and then reused, so callers that add to the returned list
	''' change the state this entity keeps.
	''' </summary>
	Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
		Get
			If Me.mLifeCycleEvaluationPath Is Nothing Then Me.mLifeCycleEvaluationPath = New List(Of Decimal?)
			Return Me.mLifeCycleEvaluationPath
		End Get
	End Property
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing


#End Region

#Region "Navigation Properties"

	''' <summary>
	''' Language rows for this entity; LanguageView and AttachLanguageEntity both operate on this
	''' collection.
	''' </summary>
	Public Overridable Property RndvRScMeLang As ICollection(Of RndvRScMeLang)
	
	Public Overridable Property RndvScMe As RndvScMe

	Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvLc As RndvLc

#End Region

    ''' <summary>
    ''' String formatting is delegated entirely to RnDConnection.GetStringFunction with this entity
    ''' as its argument.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
