Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.History
Imports RnD.Common.History
Imports RnD.Model.EF.Enums
Imports RnD.Model.EF.Localization
Imports System.Reflection
Imports RnD.Common.MetaData

<ObjectType(ObjectType.SpecificationInfoField, 65)>
<HistoryTable(GetType(RndvSpIcHs))>
<HistoryDetails(GetType(RndvSpIiHsDetails))>
Public Class RndvSpIi
    Inherits BaseEntity
    Implements IEntityWithComment, IEventRules, IFilterableEntity, IInfoFieldEntity, IUiSynchronizable, IUseConfigurationOnTranslation, IEntityWithAccessRights, IHasLocalizableValue, IHasOverridableLanguageEntity, IHasParentLanguageEntity, IEntityWithLifecycle, RnD.Common.History.IAuditable, IHasAuditableEntity, IDeactivatableEntity, IStatusChangingEntity, IHasSpreadSheet(Of RndvSpreadSheetOp, RndvSpIiSpreadSheet)

    ''' <summary>
    ''' Navigation collections start empty rather than Nothing. AttachLanguageEntity,
    ''' LanguageView and AccessRights call members on them directly and would throw on Nothing.
    ''' </summary>
    Public Sub New()
        Me.RndvSpIiAc = New HashSet(Of RndvSpIiAc)()
        Me.RndvSpIiLang = New HashSet(Of RndvSpIiLang)()
        Me.RndvSpIiComp = New HashSet(Of RndvSpIiComp)()
        ' This is assigned through the SpreadSheet property, which stores the value in
        ' _RndvSpIiSpreadSheet.
        SpreadSheet = New HashSet(Of RndvSpIiSpreadSheet)()
        Me.RndvSpIiDc = New HashSet(Of RndvSpIiDc)()
    End Sub

    Public Property WHY As String Implements IEntityWithComment.WHY
    Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            ' Filtering configuration comes from the linked RndvIe, which is Nothing until
            ' that navigation is set or loaded.
            Return Me.RndvIe
        End Get
    End Property
    Public Property LOOK_UP_PTR_IE As LookUpPtrIE Implements IInfoFieldEntity.LOOK_UP_PTR_IE
        Get
            ' This reads through RndvIe and throws NullReferenceException when the navigation
            ' is not loaded or is Nothing.
            Return Me.RndvIe.LOOK_UP_PTR_IE
        End Get
        Set(value As LookUpPtrIE)
            ' The value is written onto the related RndvIe, not onto this item, so every item
            ' sharing that RndvIe sees the change.
            Me.RndvIe.LOOK_UP_PTR_IE = value
        End Set
    End Property

    ''' <summary>
    ''' By default, translation draws on the configuration entity's language data.
    ''' </summary>
    Friend Property UseConfigurationalLanguageData As Boolean = True Implements IUseConfigurationOnTranslation.UseConfigurationalLanguageData

    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            ' Texts missing on this item fall back to the language rows of the linked RndvIe.
            Return Me.RndvIe
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' This maps each translated column of RndvSpIiLang to the RndvIeLang column used
            ' as fallback, for example IIVALUE to IEVALUE. The names are strings: if one is
            ' renamed, GetProperty returns Nothing and the dictionary initializer throws on
            ' the Nothing key. The cache is keyed by the runtime type name, so a derived or
            ' proxy type gets its own entry with the same mapping.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
                {GetType(RndvSpIiLang).GetProperty("II_SHORT_DESC"), GetType(RndvIeLang).GetProperty("SHORT_DESC")},
                {GetType(RndvSpIiLang).GetProperty("DSP_TITLE"), GetType(RndvIeLang).GetProperty("DSP_TITLE")},
                {GetType(RndvSpIiLang).GetProperty("IIVALUE"), GetType(RndvIeLang).GetProperty("IEVALUE")}
            })
        End Get
    End Property

    ''' <summary>
    ''' Short description computed depending on language. If primary language, II_SHORT_DESC_MAIN is used, otherwise SHORT_DESC of IE_LANG table
    ''' ALWAYS use this method when setting parent view short description.
    ''' </summary>
    ''' <value>Short description string.</value>
    ''' <remarks>It is computed based on III_LANG table, query generator checks this field as field that can be translated.</remarks>
    <IgnoreTrack>
    Public Property II_SHORT_DESC As String Implements IInfoFieldEntity.II_SHORT_DESC
        Get
            ' The language delegate decides the source. When it is set, the translated value
            ' for the current language is returned. Otherwise the primary-language column
            ' II_SHORT_DESC_MAIN is returned.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return II_SHORT_DESC_COMPUTED
            Else
                Return II_SHORT_DESC_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Empty and whitespace-only text is stored as Nothing, so reading the value back
            ' after setting "" or "   " gives Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            ' In language mode the main column is left untouched and the delegate records the
            ' value for the current language. Without the delegate, the value goes straight to
            ' the primary-language column.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The "RndvSpIi" key and the "II_SHORT_DESC" name are literals that must match
                ' the entries in LanguageMetadataCache. Single throws if there is no match or
                ' more than one, so renaming the class or this property breaks the setter at
                ' runtime.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSpIi").Single(Function(x) x.Name = "II_SHORT_DESC"), value, Me)
            Else
                II_SHORT_DESC_MAIN = value
            End If
            ' The computed copy is updated in both branches, so the getter in language mode
            ' returns the new value at once, without reloading.
            II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Local variable holding translated value. If language is translated
    ''' this variable should hold current language translation of field. If
    ''' there is no translation, default value is used.
    ''' </summary>
    ''' <value>Explanatory string value.</value>
    ''' <remarks>This variable is meant for temporarily holding translation value, because other
    ''' framework functionalities are relying on EF proxy mechanism (such as history), therefore
    ''' actual field cannot hold translated value. DO NOT CHANGE THIS VALUE DIRECTLY. Use field
    ''' instead (VALUE/IIVALUE).</remarks>
    Private Property IIVALUE_COMPUTED_TEMP As String = IIVALUE_COMPUTED

    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ' The IIVALUE column under its own name; VALUE reads and writes it.
    Public Property IIVALUE As String
        Get
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
    ''' <summary>
    ''' The explanatory information
    ''' This field is translated.
    ''' Value of this property is computed depending on current language (implemented in IIVALUE_COMPUTED - the name should be changed)
    '''   and stored in IIVALUE_COMPUTED_TEMP property. In current data model this property
    '''   is based on RNDV_SP_II_lang database table
    ''' </summary>
    ''' <value>Explanatory string value.</value>
    ''' <remarks>IIVALUE_COMPUTED_TEMP is temporary variable holding general information field value.</remarks>
    <CanBeOverriden(NameOf(RndvIeLang.IEVALUE)), IgnoreTrack>
    Public Property VALUE As String Implements IInfoFieldEntity.IIVALUE, IHasLocalizableValue.VALUE
        Get
            ' This follows the same rule as II_SHORT_DESC. With a delegate, the translated
            ' holder is returned. Without one, the primary-language column IIVALUE_MAIN is
            ' returned.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return IIVALUE_COMPUTED_TEMP
            Else
                Return IIVALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input becomes Nothing, as in II_SHORT_DESC.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The literal "IIVALUE" must match exactly one entry in the cache for
                ' "RndvSpIi", or Single throws.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSpIi").Single(Function(x) x.Name = "IIVALUE"), value, Me)
            Else
                Me.IIVALUE_MAIN = value
            End If
            ' This writes the TEMP holder, not IIVALUE_COMPUTED. The obsolete IIVALUE_COMPUTED
            ' therefore keeps its loaded value after VALUE is set, which differs from
            ' II_SHORT_DESC.
            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' This is short explanatory text for current information item
    ''' This field is translated.
    ''' Value of this property is computed depending on current language (implemented in
    '''   DSP_TITLE_COMPUTED - the name should be changed).
    ''' In current data model this property is based on RNDV_SP_II_lang database table
    ''' </summary>
    ''' <value>String value.</value>
    <CanBeOverriden(NameOf(RndvIeLang.DSP_TITLE)), IgnoreTrack>
    Public Property DSP_TITLE As String Implements IInfoFieldEntity.DSP_TITLE
        Get
            ' Translated title in language mode, primary-language column otherwise.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The literal "DSP_TITLE" must match exactly one cache entry, or Single
                ' throws.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSpIi").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                Me.DSP_TITLE_MAIN = value
            End If
            ' The computed copy is kept in step so the language-mode getter returns the new
            ' title.
            DSP_TITLE_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Format for QFieldEntity (RNDV_IE.FORMAT)
    ''' Used for V_IE_BLOB data view creation, and in some other cases.
    ''' </summary>
    ''' <value>Format string.</value>
    Private ReadOnly Property FORMAT As String Implements IEntityWithFormat.Format
        Get
            ' When no RndvIe is attached, an empty string is returned instead of Nothing, so
            ' callers always get a string.
            Return If(Me.RndvIe IsNot Nothing, Me.RndvIe.FORMAT, String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' This update delegate is used in cases when entity with language parts is in update operation.
    ''' In that case it is needed to create new language override with original value.
    ''' This logic is used for both recursive translation.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Holds translation (language) view attached to entity instance.
    ''' </summary>
    ''' <value>Collection of language entities.</value>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList returns a new snapshot list. Adding to it does not reach RndvSpIiLang, so
            ' use AttachLanguageEntity to link a language row.
            Return RndvSpIiLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Method is used for triggering possibility for setting linked language view elements.
    ''' This is used on update/insert operation for update proxy instance of current entity
    ''' with language parts.
    ''' </summary>
    ''' <param name="aLangEntity">Linked language view element.</param>
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored without error.
        If aLangEntity IsNot Nothing Then
            ' RndvSpIiLang holds RndvSpIiLang items, so the argument is converted on Add. Any
            ' other ILanguageEntity implementation fails that conversion at runtime.
            Me.RndvSpIiLang.Add(aLangEntity)
        End If
    End Sub

    ''' <summary>
    ''' The EntityKey order numbers give each column's position in the item's identity. IINODE,
    ''' with EntityKey(7), is also part of it, while II carries no EntityKey.
    ''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal
    <EntityKey(3)>
    Public Property IC As Decimal Implements IInfoFieldEntity.IC
    <EntityKey(4)>
    Public Property ICNODE As Decimal
    Public Property II As Decimal Implements IInfoFieldEntity.II
    ''' <summary>
    ''' The backing field for II_SHORT_DESC_COMPUTED. In language mode, II_SHORT_DESC reads and
    ''' writes through it.
    ''' </summary>
    Private _II_SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' The short explanatory text
    ''' Value of this property holds in this moment value of description in
    '''   primary language (as computed property is not used in EF framework.
    ''' In current data model this property is based on RNDV_ICLIST_ICC.II_SHORT_DESC
    '''   field in database.
    ''' </summary>
    ''' <value>Explanatory string value.</value>
    ''' <remarks>Obsolete. Use II_SHORT_DESC instead.</remarks>
    <Obsolete>
    Public Property II_SHORT_DESC_COMPUTED As String
        Get
            Return Me._II_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            Me._II_SHORT_DESC_COMPUTED = value
        End Set
    End Property
    <EntityKey(7)>
    Public Property IINODE As Decimal
    Public Property IE_VERSION As System.Nullable(Of Decimal) Implements IInfoFieldEntity.IE_VERSION
    Private _IIVALUE_COMPUTED As String
    ''' <summary>
    ''' The explanatory information
    ''' Value of this property is computed in accordance with current language (implemented in
    ''' GETCOMPUTEDSTRING function (located in RBEEVENTPROXY) ) and stored in IIVALUE_COMPUTED -
    ''' the name should be changed!
    ''' In current data model this property is based on RNDV_SP_II_lang table in database.
    ''' </summary>
    ''' <value>Explanatory string value.</value>
    ''' <remarks>Obsolete. Use VALUE instead.</remarks>
    <Obsolete>
    Public Property IIVALUE_COMPUTED As String
        Get
            Return Me._IIVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            Me._IIVALUE_COMPUTED = value
            ' The value is also copied into IIVALUE_COMPUTED_TEMP, so that VALUE in language
            ' mode returns the value loaded here. Code that writes only _IIVALUE_COMPUTED
            ' leaves VALUE returning a stale value.
            Me.IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Public Property POS_X As Decimal Implements IInfoFieldEntity.POS_X
    Public Property POS_Y As Decimal Implements IInfoFieldEntity.POS_Y
    Private _IS_PROTECTED_STR As String
    ''' <summary>
    ''' Switch whether field can be edited or not
    ''' </summary>
    ''' <value>String value [Y=yes | N=no].</value>
    ''' <remarks>Obsolete. Use IS_PROTECTED instead.</remarks>
    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return Me._IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            Me._IS_PROTECTED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Switch whether field can be edited or not
    ''' </summary>
    ''' <value>ThreeState enum value.</value>
    Public Property IS_PROTECTED As ThreeState Implements IInfoFieldEntity.IS_PROTECTED
        Get
            ' The stored code is parsed by EdmFunctions. The setter writes the enum's
            ' description, so a round trip only holds while that description is a code
            ' ConvertThreeState accepts. IS_PROTECTED_STR has a Protected setter, so outside
            ' code changes the code only through this property.
            Return EdmFunctions.ConvertThreeState(Me.IS_PROTECTED_STR)
        End Get
        Set(ByVal value As ThreeState)
            Me.IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property
    Private _MANDATORY_STR As String
    ''' <summary>
    ''' Switch whether to show field, or not
    ''' </summary>
    ''' <value>String value: [Y=yes | N=no].</value>
    ''' <remarks>Obsolete. Use MANDATORY instead.</remarks>
    <Obsolete>
    Public Property MANDATORY_STR As String
        Get
            Return Me._MANDATORY_STR
        End Get
        Protected Set(value As String)
            Me._MANDATORY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Switch whether to show field, or not
    ''' </summary>
    ''' <value>ThreeState enum value.</value>
    Public Property MANDATORY As ThreeState Implements IInfoFieldEntity.MANDATORY
        Get
            ' The same code round trip applies: description out, ConvertThreeState back in.
            Return EdmFunctions.ConvertThreeState(Me.MANDATORY_STR)
        End Get
        Set(ByVal value As ThreeState)
            Me.MANDATORY_STR = value.GetDescription()
        End Set
    End Property
    Private _HIDDEN_STR As String
    ''' <summary>
    ''' Specifies that field should be visible or hidden
    ''' </summary>
    ''' <value>String value [Y=yes (hidden) | N=no (shown)].</value>
    ''' <remarks>Obsolete. Use HIDDEN instead.</remarks>
    <Obsolete>
    Public Property HIDDEN_STR As String
        Get
            Return Me._HIDDEN_STR
        End Get
        Protected Set(value As String)
            Me._HIDDEN_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Specifies that field should be visible or hidden
    ''' </summary>
    ''' <value>ThreeState enum value.</value>
    Public Property HIDDEN As ThreeState Implements IInfoFieldEntity.HIDDEN
        Get
            ' The same code round trip applies for HIDDEN_STR.
            Return EdmFunctions.ConvertThreeState(Me.HIDDEN_STR)
        End Get
        Set(ByVal value As ThreeState)
            Me.HIDDEN_STR = value.GetDescription()
        End Set
    End Property
    Private _DSP_TITLE_COMPUTED As String
    ''' <summary>
    ''' This is short explanatory text for current information item
    ''' Value of this property holds in this moment value of description in
    '''   primary language (as computed property is not used in EF framework.
    ''' In current data model this property is based on RNDV_SP_II_lang.DSP_TITLE
    '''   field in database.
    ''' </summary>
    ''' <value>String value.</value>
    ''' <remarks>Obsolete. Use DSP_TITLE instead.</remarks>
    <Obsolete>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return Me._DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            Me._DSP_TITLE_COMPUTED = value
        End Set
    End Property
    Public Property DSP_LEN As Decimal Implements IInfoFieldEntity.DSP_LEN
    Private _DSP_TP_STR As String
    <Obsolete>
    Public Property DSP_TP_STR As String
        Get
            Return Me._DSP_TP_STR
        End Get
        Protected Set(value As String)
            Me._DSP_TP_STR = value
        End Set
    End Property
    Public Property DSP_TP As DisplayType Implements IInfoFieldEntity.DSP_TP
        Get
            ' DSP_TP_STR is parsed by ConvertDisplayType. The setter stores the DisplayType
            ' description, which must be a code that function accepts.
            Return EdmFunctions.ConvertDisplayType(Me.DSP_TP_STR)
        End Get
        Set(ByVal value As DisplayType)
            Me.DSP_TP_STR = value.GetDescription()
        End Set
    End Property
    Public Property DSP_ROWS As Decimal Implements IInfoFieldEntity.DSP_ROWS
    Public Property II_CLASS As String Implements IInfoFieldEntity.II_CLASS
    Private _LOG_HS_STR As String
    ''' <summary>
    ''' Switch whether information collected should be logged to metric system
    ''' </summary>
    ''' <value>String value [Y=yes | N=no].</value>
    ''' <remarks>Obsolete. Use LOG_HS instead.</remarks>
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return Me._LOG_HS_STR
        End Get
        Protected Set(value As String)
            Me._LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Switch whether information collected should be logged to metric system
    ''' </summary>
    ''' <value>String value [Y=yes | N=no].</value>
    Public Property LOG_HS As NullableBool Implements IInfoFieldEntity.LOG_HS
        Get
            ' This is a NullableBool, not a plain Boolean, so a stored code that is neither
            ' yes nor no can still be represented.
            Return EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.LOG_HS_STR = value.GetDescription()
        End Set
    End Property
    Private _ALLOW_MODIFY_STR As String
    ''' <summary>
    ''' Switch whether additional data can be manipulated, or not
    ''' </summary>
    ''' <value>String value [Y=yes | N=no].</value>
    ''' <remarks>Obsolete. Use ALLOW_MODIFY instead.</remarks>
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
    ''' Switch whether additional data can be manipulated, or not
    ''' It can not be null, so there is no property nullable.
    ''' </summary>
    ''' <value>String value [Y=yes | N=no].</value>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' The AllowModify description must be a code that ConvertAllowModify maps back to
            ' the same member, or the value changes on reload.
            Return EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property
    Private _ACTIVE_STR As String
    ''' <summary>
    ''' Switch whether current entity is active or not.
    ''' It is not nullable, it has not null constraint in database table.
    ''' </summary>
    ''' <value>String value [Y=active entity | N=inactive entity].</value>
    ''' <remarks>Obsolete. Use ACTIVE instead.</remarks>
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
    ''' Switch whether current entity is active or not.
    ''' It is not nullable, it has not null constraint in database table.
    ''' </summary>
    ''' <value>String value [Y=active entity | N=inactive entity].</value>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' The typed value is derived from ACTIVE_STR on every read, so only the string is
            ' persisted.
            Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.ACTIVE_STR = value.GetDescription()
        End Set
    End Property
    ''' <summary>
    ''' Foreign key to table RNDV_LC.
    ''' It is nullable, but working version has no FK constraint.
    ''' This will probably be changed in next versions.
    ''' </summary>
    ''' <value>Nullable decimal.</value>
    Public Property LC As System.Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    ''' <summary>
    ''' Major version number of RNDV_LC entity
    ''' </summary>
    ''' <value>Nullable decimal.</value>
    Public Property LC_VERSION As System.Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    ''' <summary>
    ''' Sequence number which determines order in which formulas will be calculated
    ''' </summary>
    ''' <value>Nullable decimal.</value>
    Public Property SS As System.Nullable(Of Decimal) Implements IInfoFieldEntity.SS
    ''' <summary>
    ''' Used for PIDM term
    ''' </summary>
    ''' <value>String value.</value>
    Public Property CALC_FORMULA As String
    ''' <summary>
    ''' Type of lookup
    ''' </summary>
    ''' <value>Explanatory string value.</value>
    Public Property IDENTIFIER As String
    Public Property IIVALUEF As System.Nullable(Of Double) Implements IInfoFieldEntity.IIVALUEF
    ''' <summary>
    ''' It represents classification type for single or multi response forms.
    ''' For single, code value is radio button group unique number and for
    '''   multi, values are 1, 2, etc...
    ''' </summary>
    ''' <value>String value.</value>
    Public Property RADIO_BUTTON_GROUP As String
    Private _COMMENT_REQUIRED_STR As String
    ''' <summary>
    ''' Obsolete. Use COMMENT_REQUIRED instead.
    ''' Description: Determines whether comments are mandatory for current information item.
    ''' Possible values: Y=yes, N=no.
    ''' </summary>
    ''' <value>String value [Y=comment required | N=comment not required].</value>
    <Obsolete>
    Public Property COMMENT_REQUIRED_STR As String
        Get
            Return Me._COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As String)
            Me._COMMENT_REQUIRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Description: Determines whether comments are mandatory for current information item.
    ''' Possible values: Y=yes, N=no.
    ''' </summary>
    ''' <value>String value [Y=comment required | N=comment not required].</value>
    Public Property COMMENT_REQUIRED As NullableBool
        Get
            ' COMMENT_REQUIRED is derived from COMMENT_REQUIRED_STR the same way on every
            ' read.
            Return EdmFunctions.ConvertNullableBool(Me.COMMENT_REQUIRED_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.COMMENT_REQUIRED_STR = value.GetDescription()
        End Set
    End Property
    Private _II_SHORT_DESC_MAIN As String
    ''' <summary>
    ''' Obsolete. Use II_SHORT_DESC instead.
    ''' This is short explanatory text for current information item
    ''' This is main specification (default language).
    ''' As an EF concept, it is stored in EF histories. Therefore, it is still needed.
    ''' </summary>
    ''' <value>String value.</value>
    ''' <remarks>Used for RNDV_LC CR pull requests.</remarks>
    <Obsolete>
    Public Property II_SHORT_DESC_MAIN As String
        Get
            Return Me._II_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            Me._II_SHORT_DESC_MAIN = value
        End Set
    End Property
    ''' <summary>
    ''' The primary-language value that VALUE reads and writes when no language delegate is set.
    ''' </summary>
    Private _IIVALUE_MAIN As String
    ''' <summary>
    ''' Obsolete. Use VALUE instead
    ''' The explanatory information
    ''' This is main specification (default language).
    ''' As an EF concept, it is stored in EF histories. Therefore, it is still needed.
    ''' </summary>
    ''' <value>String value.</value>
    ''' <remarks>Used for RNDV_LC CR pull requests (there it is I_VALUE).</remarks>
    <Obsolete>
    Public Property IIVALUE_MAIN As String
        Get
            Return Me._IIVALUE_MAIN
        End Get
        Protected Set(value As String)
            Me._IIVALUE_MAIN = value
        End Set
    End Property
    Private _DSP_TITLE_MAIN As String
    ''' <summary>
    ''' Obsolete. Use DSP_TITLE instead.
    ''' This is short explanatory text for current information item
    ''' This is main specification (default language).
    ''' As an EF concept, it is stored in EF histories. Therefore, it is still needed.
    ''' </summary>
    ''' <value>String value.</value>
    ''' <remarks>Used for RNDV_LC CR pull requests.</remarks>
    <Obsolete>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return Me._DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            Me._DSP_TITLE_MAIN = value
        End Set
    End Property
    Private _AR_STR As String
    ''' <summary>
    ''' Access right string value
    ''' </summary>
    ''' <value>String value.</value>
    ''' <remarks>Obsolete. Use AR instead.</remarks>
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return Me._AR_STR
        End Get
        Protected Set(value As String)
            Me._AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Access right string value
    ''' </summary>
    ''' <value>AccessRight enum value.</value>
    Public Property AR As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            ' AR_STR holds the stored access right code. The setter writes the AccessRight
            ' description, which must convert back through ConvertAccessRight.
            Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' This is a snapshot copy, not the tracked collection, so changes to it are not
            ' persisted.
            Return Me.RndvSpIiAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' LC management variable
    ''' List of lifecycle path transitions after the last GO action of any lifecycle IE.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created lazily and the same instance is returned on every call, so
            ' callers never see Nothing and their additions persist on this object.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ' Field used for LC management
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    ''' <summary>
    ''' LC management variable - to hold target state (e.g. 'GO') of completeness action.
    ''' </summary>
    Private Property mWHAT As String
    ''' <summary>
    ''' LC management variable - to hold target state (e.g. 'GO') of completeness action.
    ''' </summary>
    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(ByVal value As String)
            ' Once mWHAT holds the description of What.INITIAL, every later assignment is
            ' silently dropped, so INITIAL stays for the rest of this instance's life. Before
            ' that, any value, including Nothing, is accepted.
            If Me.mWHAT <> Global.RnD.Common.Enums.What.INITIAL.GetDescription() Then
                Me.mWHAT = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' LC management variable - holds human readable target state transition description
    ''' </summary>
    ''' <value>Target state transition description.</value>
    ''' <remarks>Obsolete. Why? Does not exists in database.</remarks>
    <Obsolete>
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION
    ''' <summary>
    ''' Main transition table's sequence identifier
    ''' </summary>
    ''' <value>Decimal value.</value>
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
    ''' <summary>
    ''' Main event's sequence identifier
    ''' </summary>
    ''' <value>Decimal value.</value>
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History recording is on for every new instance unless it is switched off before saving.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements RnD.Common.History.IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As RnD.Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' This entity records its own history, so it returns itself as the auditable
            ' entity.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The configuration object that supplies filtering, format and fallback texts.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvIe As RndvIe
    ''' <summary>
    ''' These rows back the AccessRights snapshot.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvSpIiAc As ICollection(Of RndvSpIiAc)
    Public Overridable Property RndvSpIiLang As ICollection(Of RndvSpIiLang)
    Public Overridable Property RndvSpIc As RndvSpIc
    Public Overridable Property RndvSpIiComp As ICollection(Of RndvSpIiComp)
    Public Overridable Property RndvSp As RndvSp
    Private _RndvSpIiSpreadSheet As ICollection(Of RndvSpIiSpreadSheet)
    Public Overridable Property SpreadSheet As ICollection(Of RndvSpIiSpreadSheet) Implements IHasSpreadSheet(Of RndvSpreadSheetOp, RndvSpIiSpreadSheet).SpreadSheet
        Get
            Return Me._RndvSpIiSpreadSheet
        End Get
        Set(value As ICollection(Of RndvSpIiSpreadSheet))
            Me._RndvSpIiSpreadSheet = value
        End Set
    End Property
    Public Overridable Property RndvSpIiDc As ICollection(Of RndvSpIiDc)

    Public Overrides Function ToString() As String
        ' The text form is built by RnDConnection rather than from the fields here.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
