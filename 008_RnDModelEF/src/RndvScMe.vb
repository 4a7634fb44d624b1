' Defines an entity keyed by seven decimal columns, made of mapped columns, navigation collections
' and wrapper properties layered over them. Three text values (short description, description and
' VALUE) are localizable: each wrapper reads and writes either a MAIN column or, when a language
' delegate is attached, a computed copy plus that delegate. Enum-like columns are stored as
' strings, and typed properties convert them on every get and store each enum's description on
' set. Many members only satisfy the implemented interfaces by passing straight through to
' columns, while the audit members add a sticky WHAT value and a lifecycle path that is created on
' first use.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports System.Reflection
Imports RnD.Common.MetaData

''' <summary>
''' History rows and history detail rows for this entity use the two types named in these
''' attributes.
''' </summary>
<ObjectType(ObjectType.Method, 57), HistoryTable(GetType(RndvScMeHs)), HistoryDetails(GetType(RndvScMeHsDetails))>
Public Class RndvScMe
    Inherits BaseEntity
    Implements IHasValueF
    Implements IEntityWithUnit
    Implements IEventRules
    Implements IUiSynchronizable
    Implements IEntityWithAccessRights
    Implements IHasLocalizableValue
    Implements IHasDescriptions
    Implements IHasParentLanguageEntity
    Implements IHasNodeNumber
    
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IEntityWithExecDates
    Implements IDeactivatableEntity
    Implements IStatusChangingEntity
    Implements IEntityWithLastComment

#Region "Interfaces"

    ''' <summary>
    ''' Routes the interface's access right to AR, so reads and writes go through AR_STR and its
    ''' string conversion.
    ''' </summary>
    Private Property IEntityWithAccessRights_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property
    ''' <summary>
    ''' Builds a new list cast from RndvScMeAc on each call, so adding to or removing from the
    ''' returned list leaves the navigation collection unchanged.
    ''' </summary>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvScMeAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Returns whatever the RndvMt navigation currently holds, including Nothing.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvMt
        End Get
    End Property

#Region "SHORT_DESC"

    '------------------------------------ SHORT_DESC data ----------------------------------
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Maps RndvScMeLang properties to their RndvMtLang counterparts, ME_SHORT_DESC to
            ' SHORT_DESC and DESCRIPTION to DESCRIPTION, and VALUE_S has no entry. The cache key
            ' is the runtime type name, so a derived type gets its own entry. The dictionary
            ' argument is built on every call, but once an entry exists for the name, the cached
            ' one is returned.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {{GetType(RndvScMeLang).GetProperty("ME_SHORT_DESC"), GetType(RndvMtLang).GetProperty("SHORT_DESC")}, {GetType(RndvScMeLang).GetProperty("DESCRIPTION"), GetType(RndvMtLang).GetProperty("DESCRIPTION")}})
        End Get
    End Property
    ' The ME_SHORT_DESC column under its own name; SHORT_DESC reads and writes it.
    Public Property ME_SHORT_DESC As String
        Get
            ' Both accessors go through SHORT_DESC, so blank text assigned here is also stored as
            ' Nothing and follows the language delegate when one is attached.
            Return SHORT_DESC
        End Get
        Set(value As String)
            SHORT_DESC = value
        End Set
    End Property
    ''' <summary>
    ''' Wrapper property for multilingual SHORT_DESC
    ''' </summary>
    ''' <value>Short description in the set language</value>
    <Filterable, IgnoreTrack>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' Whether a delegate is present selects the mode. With one, the value last written
            ' through this wrapper or assigned to the COMPUTED column is returned. Without one,
            ' the MAIN column is returned.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return ME_SHORT_DESC_COMPUTED
            Else
                Return ME_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalized, so an empty string or three spaces is stored as Nothing
            ' rather than as text.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single requires exactly one localizable property named ME_SHORT_DESC registered
                ' under RndvScMe and throws otherwise. The delegate receives that property, the
                ' normalized value and this entity, and the MAIN column is not written in this
                ' branch.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScMe").Single(Function(x) x.Name = "ME_SHORT_DESC"), value, Me)
            Else
                ME_SHORT_DESC_MAIN = value
            End If
            ' Written in both branches so that a following read in delegate mode returns the value
            ' just set.
            ME_SHORT_DESC_COMPUTED = value
        End Set
    End Property

#End Region

#Region "DESCRIPTION"

    ''' <summary>
    ''' Wrapper property for multilingual DESCRIPTION
    ''' </summary>
    ''' <value>Description in the set language</value>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' Same switch as SHORT_DESC: DESCRIPTION_COMPUTED while a language delegate is
            ' attached, DESCRIPTION_MAIN otherwise.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the localizable properties registered for RndvScMe lack
                ' DESCRIPTION or list it more than once.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScMe").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

#End Region

#Region "VALUE_S"

    '------------------------------------ VALUE_S data ----------------------------------
    Private Property VALUE_S_COMPUTED_TEMP As String = VALUE_S_COMPUTED

    ' The VALUE_S column under its own name; VALUE reads and writes it.
    Public Property VALUE_S As String
        Get
            ' Delegates to VALUE, so blank text becomes Nothing and the language delegate is used
            ' when one is attached.
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other two wrappers, VALUE keeps its delegate-mode value in the private
    ''' VALUE_S_COMPUTED_TEMP rather than in a COMPUTED column. Assigning VALUE_S_COMPUTED copies
    ''' into TEMP, but setting VALUE writes only TEMP, so VALUE_S_COMPUTED keeps its own last
    ''' assignment while VALUE reports the newest value.
    ''' </summary>
    <Filterable, IgnoreTrack>
    Public Property VALUE As String Implements IHasLocalizableValue.Value
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_S_COMPUTED_TEMP
            Else
                Return VALUE_S_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate gets the VALUE_S localizable property, found with Single, and the
                ' normalized value. VALUE_S_MAIN is not written in this branch.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScMe").Single(Function(x) x.Name = "VALUE_S"), value, Me)
            Else
                VALUE_S_MAIN = value
            End If
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Exposes FORMAT read-only through the format interface, which therefore cannot change it.
    ''' </summary>
    Private ReadOnly Property IEntityWithFormat_Format As String Implements IEntityWithFormat.Format
        Get
            Return FORMAT
        End Get
    End Property

    '---------------------------------- IHasLanguageEntity ----------------------------------
    Private _AddLanguageInstanceDelegate As AddLanguageInstance
    ''' <summary>
    ''' Excluded from serialization by the attribute. Whether it holds a delegate decides, in all
    ''' three localizable wrappers, between the MAIN columns and the computed values, and whether
    ''' writes go to the delegate.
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

    ''' <summary>
    ''' Like AccessRights, this returns a fresh list each time, so new language entities reach
    ''' RndvScMeLang only through AttachLanguageEntity.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvScMeLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    ''' <summary>
    ''' Nothing is ignored. Any other argument must be an RndvScMeLang, or DirectCast throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvScMeLang.Add(DirectCast(aLangEntity, RndvScMeLang))
        End If
    End Sub

    '------------------------------------ IHasNodeNumber data ------------------------------------
    Public Property NodeNumber As Decimal Implements IHasNodeNumber.NodeNumber
        Get
            ' NodeNumber is MENODE, the seventh key column, so setting it changes this entity's
            ' key.
            Return MENODE
        End Get
        Set(value As Decimal)
            MENODE = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes UNIT read-only to the unit interface.
    ''' </summary>
    Private ReadOnly Property IEntityWithUnit_Unit As String Implements IEntityWithUnit.Unit
        Get
            Return UNIT
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the numeric VALUE_F column directly, separate from the localized text in
    ''' VALUE.
    ''' </summary>
    Private Property IHasValueF_VALUE_F As Nullable(Of Double) Implements IHasValueF.VALUE_F
        Get
            Return VALUE_F
        End Get
        Set(value As Nullable(Of Double))
            VALUE_F = value
        End Set
    End Property

#End Region

#Region "Db Attributes"

    ''' <summary>
    ''' The seven EntityKey attributes number the composite key columns in order, from SC through
    ''' MENODE.
    ''' </summary>
    <EntityKey(1)>
    Public Property SC As Decimal
    <EntityKey(2)>
    Public Property PG As Decimal
    <EntityKey(3)>
    Public Property PGNODE As Decimal
    <EntityKey(4)>
    Public Property PA As Decimal
    <EntityKey(5)>
    Public Property PANODE As Decimal
    <EntityKey(6)>
    Public Property [ME] As Decimal
    <EntityKey(7)>
    Public Property MENODE As Decimal

    Public Property MT_VERSION As Nullable(Of Decimal)

    Private _DESCRIPTION_COMPUTED As String
    ''' <summary>
    ''' The backing string columns marked Obsolete draw a compiler warning when used directly. Their
    ''' setters are Protected, so code outside the class hierarchy changes them only through the
    ''' typed or wrapper properties.
    ''' </summary>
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

    <Filterable>
    Public Property VALUE_F As Nullable(Of Double)
    Private _VALUE_S_COMPUTED As String
    <Obsolete>
    Public Property VALUE_S_COMPUTED As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_S_COMPUTED = value
            ' Copying here keeps VALUE's delegate-mode reading equal to each value assigned to
            ' this column.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property
    Private _VALUE_S_MAIN As String
    <Obsolete>
    Public Property VALUE_S_MAIN As String
        Get
            Return _VALUE_S_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_S_MAIN = value
        End Set
    End Property

    <Filterable>
    Public Property UNIT As String
    Public Property EXEC_START_DATE As Nullable(Of DateTimeOffset) Implements IEntityWithExecDates.EXEC_START_DATE
    Public Property EXEC_END_DATE As Nullable(Of DateTimeOffset) Implements IEntityWithExecDates.EXEC_END_DATE
    <Filterable>
    Public Property EXECUTOR As Nullable(Of Decimal)
    Public Property EQ As Nullable(Of Decimal)
    Public Property EQ_VERSION As Nullable(Of Decimal)
    <Filterable>
    Public Property PLANNED_EXECUTOR As Nullable(Of Decimal)
    <Filterable>
    Public Property PLANNED_EQ As Nullable(Of Decimal)
    Public Property PLANNED_EQ_VERSION As Nullable(Of Decimal)
    <Filterable>
    Public Property ASSIGN_DATE As Nullable(Of DateTimeOffset)
    <Filterable>
    Public Property ASSIGNED_BY As Nullable(Of Decimal)
    Public Property DELAY As Decimal
    Public Property FORMAT As String
    Public Property ACCURACY As Nullable(Of Double)
    <Filterable>
    Public Property REAL_COST As String
    Public Property REAL_TIME As String

    Private _ME_RESULT_EDITABLE_STR As String
    <Obsolete>
    Public Property ME_RESULT_EDITABLE_STR As String
        Get
            Return _ME_RESULT_EDITABLE_STR
        End Get
        Protected Set(value As String)
            _ME_RESULT_EDITABLE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Typed view over ME_RESULT_EDITABLE_STR. The getter runs ConvertNullableBool on the stored
    ''' string at every read, and the setter stores the enum's description, so the column holds
    ''' descriptions rather than enum names or numbers. The other enum-typed properties below follow
    ''' the same pattern with their own converters.
    ''' </summary>
    Public Property ME_RESULT_EDITABLE As NullableBool
        Get
            Return ConvertNullableBool(ME_RESULT_EDITABLE_STR)
        End Get
        Set(value As NullableBool)
            ME_RESULT_EDITABLE_STR = value.GetDescription
        End Set
    End Property

    Public Property NEXT_CELL As Nullable(Of Decimal)
    Public Property SOP As String
    Public Property SOP_VERSION As Nullable(Of Decimal)
    Public Property PLAUS_LOW As Nullable(Of Double)
    Public Property PLAUS_HIGH As Nullable(Of Double)
    Public Property WINSIZE_X As Decimal
    Public Property WINSIZE_Y As Decimal
    Public Property REANALYSIS As Nullable(Of Decimal)
    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.Last_Comment
    Public Property ME_CLASS As String
    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS
    <Filterable>
    Public Property SC_VALUE As String

    Private _ME_SHORT_DESC_COMPUTED As String
    <Obsolete>
    Public Property ME_SHORT_DESC_COMPUTED As String
        Get
            Return _ME_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _ME_SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _ME_SHORT_DESC_MAIN As String
    <Obsolete>
    Public Property ME_SHORT_DESC_MAIN As String
        Get
            Return _ME_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _ME_SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _MANUALLY_ENTERED_STR As String
    <Obsolete>
    Public Property MANUALLY_ENTERED_STR As String
        Get
            Return _MANUALLY_ENTERED_STR
        End Get
        Protected Set(value As String)
            _MANUALLY_ENTERED_STR = value
        End Set
    End Property
    Public Property MANUALLY_ENTERED As NullableBool
        Get
            Return ConvertNullableBool(MANUALLY_ENTERED_STR)
        End Get
        Set(value As NullableBool)
            MANUALLY_ENTERED_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_ADD_STR As String
    <Obsolete>
    Public Property ALLOW_ADD_STR As String
        Get
            Return _ALLOW_ADD_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ADD_STR = value
        End Set
    End Property
    Public Property ALLOW_ADD As NullableBool
        Get
            Return ConvertNullableBool(ALLOW_ADD_STR)
        End Get
        Set(value As NullableBool)
            ALLOW_ADD_STR = value.GetDescription
        End Set
    End Property

    Private _MANUALLY_ADDED_STR As String
    <Obsolete>
    Public Property MANUALLY_ADDED_STR As String
        Get
            Return _MANUALLY_ADDED_STR
        End Get
        Protected Set(value As String)
            _MANUALLY_ADDED_STR = value
        End Set
    End Property
    Public Property MANUALLY_ADDED As NullableBool
        Get
            Return ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set(value As NullableBool)
            MANUALLY_ADDED_STR = value.GetDescription
        End Set
    End Property

    Private _DELAY_UNIT_STR As String
    <Obsolete>
    Public Property DELAY_UNIT_STR As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses ConvertDelayUnit instead of the boolean converter, and the stored text is the DelayUnit
    ''' value's description.
    ''' </summary>
    Public Property DELAY_UNIT As DelayUnit
        Get
            Return ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(value As DelayUnit)
            DELAY_UNIT_STR = value.GetDescription
        End Set
    End Property

    Private _CALIBRATION_STR As String
    <Obsolete>
    Public Property CALIBRATION_STR As String
        Get
            Return _CALIBRATION_STR
        End Get
        Protected Set(value As String)
            _CALIBRATION_STR = value
        End Set
    End Property
    Public Property CALIBRATION As NullableBool
        Get
            Return ConvertNullableBool(CALIBRATION_STR)
        End Get
        Set(value As NullableBool)
            CALIBRATION_STR = value.GetDescription
        End Set
    End Property

    Private _CONFIRM_COMPLETE_STR As String
    <Obsolete>
    Public Property CONFIRM_COMPLETE_STR As String
        Get
            Return _CONFIRM_COMPLETE_STR
        End Get
        Protected Set(value As String)
            _CONFIRM_COMPLETE_STR = value
        End Set
    End Property
    Public Property CONFIRM_COMPLETE As NullableBool
        Get
            Return ConvertNullableBool(CONFIRM_COMPLETE_STR)
        End Get
        Set(value As NullableBool)
            CONFIRM_COMPLETE_STR = value.GetDescription
        End Set
    End Property

    Private _AUTORECALC_STR As String
    <Obsolete>
    Public Property AUTORECALC_STR As String
        Get
            Return _AUTORECALC_STR
        End Get
        Protected Set(value As String)
            _AUTORECALC_STR = value
        End Set
    End Property
    Public Property AUTORECALC As NullableBool
        Get
            Return ConvertNullableBool(AUTORECALC_STR)
        End Get
        Set(value As NullableBool)
            AUTORECALC_STR = value.GetDescription
        End Set
    End Property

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
    Public Property LOG_HS As NullableBool
        Get
            Return ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Also serves the lifecycle interface, so lifecycle code reads and writes ALLOW_MODIFY_STR
    ''' through this conversion.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Backs the deactivation interface's ACTIVE flag through the same string conversion.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property

    Private _AR_STR As String
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The access-right interface member also reads and writes here, so AR_STR is the one stored
    ''' copy.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    ''' <summary>
    ''' Created on first read and kept afterwards, so callers never get Nothing and every caller
    ''' appends to the same list for the life of this instance.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' While the stored value differs from the Planning description, each assignment is
            ' kept. Once it equals that description, later assignments are dropped, so setting
            ' Planning and then another value leaves Planning in place.
            If mWHAT <> RnD.Common.Enums.What.Planning.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is enabled by default for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity serves as its own auditable entity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Db Relationships"

    ''' <summary>
    ''' Collection navigations start as empty HashSets so that items can be added to a new entity
    ''' right away. Being Overridable lets Entity Framework override them in lazy-loading proxies.
    ''' </summary>
    Public Overridable Property RndvScMeCell As ICollection(Of RndvScMeCell) = New HashSet(Of RndvScMeCell)
    Public Overridable Property RndvScPa As RndvScPa
    Public Overridable Property RndvSs As RndvSs
    <ConfigurationalObject>
    Public Overridable Property RndvMt As RndvMt
    ''' <summary>
    ''' RndvScMeAc is the collection that AccessRights copies from.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvScMeAc As ICollection(Of RndvScMeAc) = New HashSet(Of RndvScMeAc)
    Public Overridable Property RndvScMeAu As ICollection(Of RndvScMeAu) = New HashSet(Of RndvScMeAu)
    Public Overridable Property RndvLc As RndvLc
    Public Overridable Property RndvSc As RndvSc
    ''' <summary>
    ''' RndvScMeLang receives the entities passed to AttachLanguageEntity and is the source of
    ''' LanguageView.
    ''' </summary>
    Public Overridable Property RndvScMeLang As ICollection(Of RndvScMeLang) = New HashSet(Of RndvScMeLang)
    Public Overridable Property RndvRScMe As ICollection(Of RndvRScMe) = New HashSet(Of RndvRScMe)
    Public Overridable Property RndvEqCt As ICollection(Of RndvEqCt) = New HashSet(Of RndvEqCt)
    Public Overridable Property RndvEqInt As ICollection(Of RndvEqInt) = New HashSet(Of RndvEqInt)

    ''' <summary>
    ''' RndvUs, RndvUsExecutor and RndvUsPlannedExecutor share the RndvUs type but are separate
    ''' navigations.
    ''' </summary>
    Public Overridable Property RndvUs As RndvUs
    Public Overridable Property RndvEq As RndvEq
    Public Overridable Property RndvUsExecutor As RndvUs
    Public Overridable Property RndvUsPlannedExecutor As RndvUs

#End Region

    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction applied to this entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
