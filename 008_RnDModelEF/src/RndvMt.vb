' Defines one persisted entity whose flag, enum and access-right values are stored as text columns
' and exposed through typed wrapper properties. Each wrapper's setter writes
' value.GetDescription() into its Obsolete _STR column, and its getter parses that column back
' through an EdmFunctions converter. The two description properties go through
' UpdateLanguageInstanceDelegate when it is set and through their _MAIN columns when it is not.
' The constructor turns history on and gives every collection navigation property an empty set, so
' they can be added to at once.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

<ObjectType(ObjectType.MethodDefinition, 29)>
<HistoryTable(GetType(RndvMtHs))>
<HistoryDetails(GetType(RndvMtHsDetails))>
Partial Public Class RndvMt
    Inherits BaseEntity
    Implements IEntityWithAccessRights
    Implements IHasLanguageEntity
    Implements IHasDescriptions
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IEntityWithAttributes
    Implements IConfigurationalEntityWithVersioning
    Implements IDeactivatableEntity
    Implements ITransferableEntityWithVersioning
    Implements IHasSequence
    Implements IEntityWithEffectiveDates
    Implements IConfEntityWithNumericId
    
    Implements IStatusChangingEntity
    Implements IStatusChangingConfigurationEntity
    Implements IAssignableToWorkspace
    Implements IEntityWithLastComment


    ''' <summary>
    ''' Runs before any mapping or caller code, so a new instance starts with history on and no
    ''' collection set to Nothing.
    ''' </summary>
    Public Sub New()
        EnableHistory = True

        ' Each ICollection navigation property gets an empty HashSet here, so
        ' AttachLanguageEntity, AccessRights and LanguageView can use them without null checks;
        ' RndvSs and RndvLc are single references and stay Nothing.
        RndvMtCellList = New HashSet(Of RndvMtCellList)()
        RndvScMe = New HashSet(Of RndvScMe)()
        RndvMtAc = New HashSet(Of RndvMtAc)()
        RndvMtAu = New HashSet(Of RndvMtAu)()
        RndvPrMt = New HashSet(Of RndvPrMt)()
        RndvMtEqTp = New HashSet(Of RndvMtEqTp)()
        RndvMtLang = New HashSet(Of RndvMtLang)()
        RndvMtCell = New HashSet(Of RndvMtCell)()
        RndvMtMr = New HashSet(Of RndvMtMr)()
        RndvMtDc = New HashSet(Of RndvMtDc)()
        RndvMtCm = New HashSet(Of RndvMtCm)()
    End Sub
#Region "Properties"

    ''' <summary>
    ''' Holds no value of its own; it reads and writes AR, so the value is kept as text in AR_STR.
    ''' </summary>
    Property AccessRight() As AccessRight Implements IEntityWithAccessRights.AccessRight
        Set(value As AccessRight)
            AR = value
        End Set
        Get
            Return AR
        End Get
    End Property
    ''' <summary>
    ''' Builds a new list on each call, so adding to or removing from the result never changes
    ''' RndvMtAc; Cast throws InvalidCastException if an element does not implement
    ''' IAccessRightEntity.
    ''' </summary>
    ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvMtAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property


    ''' <summary>
    ''' The getter reads SHORT_DESC_COMPUTED when the language delegate is set and SHORT_DESC_MAIN
    ''' otherwise; the setter first turns blank input into Nothing, so "   " is stored as Nothing.
    ''' </summary>
    Public Property [SHORT_DESC] As String Implements IHasDescriptions.SHORT_DESC
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the metadata for "RndvMt" holds exactly one localizable
                ' property named SHORT_DESC; in this branch SHORT_DESC_MAIN is left unchanged.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvMt").
                    Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' Runs in both branches, so a read made after the delegate is attached returns the
            ' last value set.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same routing as SHORT_DESC: whitespace becomes Nothing, the delegate gets the
    ''' DESCRIPTION metadata entry when set, and DESCRIPTION_COMPUTED is always updated.
    ''' </summary>
    Public Property [DESCRIPTION] As String Implements IHasDescriptions.DESCRIPTION
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvMt").
                    Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Whether this is Nothing decides where both description properties read and write; it is
    ''' excluded from serialization.
    ''' </summary>
    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    ''' <summary>
    ''' Returns a new list copy of RndvMtLang, so changes to it are not written back.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvMtLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored rather than added to RndvMtLang.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvMtLang.Add(aLangEntity)
        End If
    End Sub
''' <summary>
''' The auto-property's hidden backing field _MT is also the storage read and written by ID.
''' </summary>
Public Property MT As Decimal
    ''' <summary>
    ''' Shares _MT with MT, so after ID = 5 reading MT gives 5, and the reverse holds too.
    ''' </summary>
    <EntityKey(1)>
Public Property [ID] As Decimal Implements IConfEntityWithNumericId.ID
        Get
            Return _MT
        End Get
        Set(value As Decimal)
            _MT = value
        End Set
    End Property

    Public Property [VERSION] As Decimal Implements IConfigurationalEntityWithVersioning.Version

    Public Property [EFFECTIVE_FROM] As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property [EFFECTIVE_TILL] As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    <Obsolete>
    Property [DESCRIPTION_COMPUTED] As String
    <Obsolete>
    Property [DESCRIPTION_MAIN] As String

    Public Property [UNIT] As String

    Public Property [EST_COST] As String
    Public Property [EST_TIME] As String
    Public Property [ACCURACY] As Nullable(Of Double)
    ''' <summary>
    ''' Obsolete _STR properties like this one hold the stored text; the typed property that follows
    ''' has no storage of its own.
    ''' </summary>
    <Obsolete>
    Property [IS_TEMPLATE_STR] As String
    ''' <summary>
    ''' The setter stores value.GetDescription() and the getter parses it with ConvertNullableBool,
    ''' so the typed value lasts only as far as that converter reads the description text back.
    ''' </summary>
    Public Property [IS_TEMPLATE] As NullableBool
        Set(value As NullableBool)
            IS_TEMPLATE_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
        End Get
    End Property
    <Obsolete>
    Property [ME_RESULT_EDITABLE_STR] As String
    Public Property [ME_RESULT_EDITABLE] As NullableBool
        Set(value As NullableBool)
            ME_RESULT_EDITABLE_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(ME_RESULT_EDITABLE_STR)
        End Get
    End Property

    Public Property [EXECUTOR] As Nullable(Of Decimal)
    Public Property [SOP] As String
    Public Property [SOP_VERSION] As Nullable(Of Decimal)
    Public Property [PLAUS_LOW] As Nullable(Of Double)
    Public Property [PLAUS_HIGH] As Nullable(Of Double)
    Public Property [WINSIZE_X] As Decimal
    Public Property [WINSIZE_Y] As Decimal
    Public Property [SC_LC] As Nullable(Of Decimal)
    Public Property [SC_LC_VERSION] As Nullable(Of Decimal)
    Public Property [DEF_AU_LEVEL] As String
    Public Property [DEF_VAL] As String
    Public Property [FORMAT] As String
    <Obsolete>
    Property [INHERIT_AU_STR] As String
    ''' <summary>
    ''' Stored in INHERIT_AU_STR and read back with ConvertThreeState rather than the NullableBool
    ''' converter.
    ''' </summary>
    Property [INHERIT_AU] As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
    End Property
    Public Property [LAST_COMMENT] As String Implements IEntityWithLastComment.LAST_COMMENT
    Public Property [MT_CLASS] As String

    Public Property [LC] As Nullable(Of Decimal) Implements IStatusChangingConfigurationEntity.LC
    Public Property [LC_VERSION] As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Public Property [SS] As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS
    <Obsolete>
    Property [SHORT_DESC_COMPUTED] As String
    <Obsolete>
    Property [SHORT_DESC_MAIN] As String
    <Obsolete>
    Property [CALIBRATION_STR] As String
    Public Property [CALIBRATION] As NullableBool
        Set(value As NullableBool)
            CALIBRATION_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(CALIBRATION_STR)
        End Get
    End Property
    <Obsolete>
    Property [AUTORECALC_STR] As String
    Public Property [AUTORECALC] As NullableBool
        Set(value As NullableBool)
            AUTORECALC_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(AUTORECALC_STR)
        End Get
    End Property
    <Obsolete>
    Property [CONFIRM_COMPLETE_STR] As String
    Public Property [CONFIRM_COMPLETE] As NullableBool
        Set(value As NullableBool)
            CONFIRM_COMPLETE_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(CONFIRM_COMPLETE_STR)
        End Get
    End Property
    <Obsolete>
    Property [AUTO_CREATE_CELLS_STR] As String
    Public Property [AUTO_CREATE_CELLS] As NullableBool
        Set(value As NullableBool)
            AUTO_CREATE_CELLS_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(AUTO_CREATE_CELLS_STR)
        End Get
    End Property
    <Obsolete>
    Property [DEF_VAL_TP_STR] As String
    ''' <summary>
    ''' Round-trips through DEF_VAL_TP_STR with ConvertDefaultValueType.
    ''' </summary>
    Public Property [DEF_VAL_TP] As DefaultValueType
        Set(value As DefaultValueType)
            DEF_VAL_TP_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertDefaultValueType(DEF_VAL_TP_STR)
        End Get
    End Property
    <Obsolete>
    Property [LOG_HS_STR] As String
    Public Property [LOG_HS] As NullableBool
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
    End Property
    <Obsolete>
    Property [ALLOW_MODIFY_STR] As String
    ''' <summary>
    ''' Kept as text in ALLOW_MODIFY_STR and parsed with ConvertAllowModify on every read.
    ''' </summary>
    Public Property [ALLOW_MODIFY] As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
    End Property
    <Obsolete>
    Property [ACTIVE_STR] As String
    ''' <summary>
    ''' Kept in ACTIVE_STR and reread through ConvertNullableBool on each access.
    ''' </summary>
    Public Property [ACTIVE] As NullableBool Implements IDeactivatableEntity.Active
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
    End Property
    <Obsolete>
    Property [AR_STR] As String
    ''' <summary>
    ''' Also the storage behind AccessRight, so both give the same value, parsed from AR_STR by
    ''' ConvertAccessRight.
    ''' </summary>
    Public Property [AR] As AccessRight
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
    End Property
    <Obsolete>
    Property [TRANSFERRED_STR] As String
    ''' <summary>
    ''' Stored in TRANSFERRED_STR and parsed with ConvertNullableBool.
    ''' </summary>
    Public Property [TRANSFERRED] As NullableBool Implements ITransferableEntityWithVersioning.Transferred
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
    End Property
    Public Property [UNIQUE_ID] As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    ''' <summary>
    ''' Stays Nothing until the property below is first read.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) = Nothing
    ''' <summary>
    ''' The first read creates an empty list, and later reads return that same instance, so items
    ''' callers append are kept between calls.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Nullable(Of Decimal))()
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ''' <summary>
    ''' Private storage behind WHAT, which adds the release check on assignment.
    ''' </summary>
    Private Property mWHAT As String
    Public Property [WHAT] As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.Release, further assignments are ignored:
            ' after setting Release, setting any other value leaves Release in place; before that,
            ' every assignment is taken.
            If Me.mWHAT <> Common.Enums.What.Release.GetDescription() Then Me.mWHAT = value
        End Set
    End Property
    Public Property [WHAT_DESCRIPTION] As String Implements IAuditable.WHAT_DESCRIPTION


    <IgnoreTrack>
    Public Property [TR_SEQ] As Decimal Implements IAuditable.TR_SEQ

    <IgnoreTrack>
    Public Property [EV_SEQ] As Decimal Implements IAuditable.EV_SEQ
    Public Property [EnableHistory] As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns this instance itself, so audit code reaching it through IHasAuditableEntity works on
    ''' the same object and its fields.
    ''' </summary>
    ReadOnly Property [AuditableEntity] As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Collection navigation properties are Overridable and start as empty sets from the
    ''' constructor; assigning Nothing to one breaks the members that enumerate it.
    ''' </summary>
    Public Overridable Property [RndvMtCellList] As ICollection(Of RndvMtCellList)

    Public Overridable Property [RndvScMe] As ICollection(Of RndvScMe)

    ''' <summary>
    ''' Marked with AccessRightObject; AccessRights reads from this same collection.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property [RndvMtAc] As ICollection(Of RndvMtAc)

    ''' <summary>
    ''' Single related references; unlike the collections, the constructor does not set them, so
    ''' they are Nothing until assigned.
    ''' </summary>
    Public Overridable Property [RndvSs] As RndvSs
    Public Overridable Property [RndvLc] As RndvLc
    Public Overridable Property [RndvMtAu] As ICollection(Of RndvMtAu)

    Public Overridable Property [RndvPrMt] As ICollection(Of RndvPrMt)

    Public Overridable Property [RndvMtEqTp] As ICollection(Of RndvMtEqTp)

    Public Overridable Property [RndvMtLang] As ICollection(Of RndvMtLang)

    Public Overridable Property [RndvMtCell] As ICollection(Of RndvMtCell)

    Public Overridable Property [RndvMtMr] As ICollection(Of RndvMtMr)

    Public Overridable Property [RndvMtDc] As ICollection(Of RndvMtDc)

    Public Overridable Property [RndvMtCm] As ICollection(Of RndvMtCm)
#End Region
#Region "Methods"
    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction, which is passed this instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class
