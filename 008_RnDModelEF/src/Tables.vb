' Defines three auditable entity classes, RndvFmComp, RndvFmCPs and RndvFmFavorite, each holding
' one record's columns as plain properties. Each class names its history types through
' HistoryTable and HistoryDetails, and each constructor switches history on. Tri-state flags are
' kept as description text in Obsolete *_STR properties with protected setters. They are read and
' written through NullableBool wrappers that convert with EdmFunctions.ConvertNullableBool and
' GetDescription. The IAuditable members follow one pattern in every class: WHAT writes through a
' guarded private mWHAT, AuditableEntity returns the instance itself, and ToString hands the
' instance to RnDConnection.GetStringFunction.
Option Explicit On

Imports System
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnDc = RnD.Common

''' <summary>
''' Columns of one RndvFmComp record, with RndvFmCompHs and RndvFmCompHsDetails named as its history
''' types; RQ, MAT and UNIQUE_ID are the only properties carrying EntityKey, with ordinals 1, 2 and
''' 3.
''' </summary>
<HistoryTable(GetType(RndvFmCompHs))>
<HistoryDetails(GetType(RndvFmCompHsDetails))>
Public Class RndvFmComp
    Inherits BaseEntity
    Implements IEventRules, RnDc.IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Every new instance starts with EnableHistory set to True; nothing else in the class changes
    ''' it, so a caller that wants no history must clear it after construction.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub

    Private _RQ As Decimal
    <EntityKey(1)>
    Public Property RQ() As Decimal
        Get
            Return _RQ
        End Get
        Set(ByVal value As Decimal)
            _RQ = value
        End Set
    End Property

    Private _MAT As Decimal
    <EntityKey(2)>
    Public Property MAT() As Decimal
        Get
            Return _MAT
        End Get
        Set(ByVal value As Decimal)
            _MAT = value
        End Set
    End Property

    Private _UNIQUE_ID As Decimal
    <EntityKey(3)>
    Public Property UNIQUE_ID() As Decimal
        Get
            Return _UNIQUE_ID
        End Get
        Set(ByVal value As Decimal)
            _UNIQUE_ID = value
        End Set
    End Property

    Private _SP As Decimal

    Public Property SP() As Decimal
        Get
            Return _SP
        End Get
        Set(ByVal value As Decimal)
            _SP = value
        End Set
    End Property

    Private _SP_VERSION As Decimal

    Public Property SP_VERSION() As Decimal
        Get
            Return _SP_VERSION
        End Get
        Set(ByVal value As Decimal)
            _SP_VERSION = value
        End Set
    End Property

    Private _CP As Decimal

    Public Property CP() As Decimal
        Get
            Return _CP
        End Get
        Set(ByVal value As Decimal)
            _CP = value
        End Set
    End Property

    Private _CP_VERSION As Decimal

    Public Property CP_VERSION() As Decimal
        Get
            Return _CP_VERSION
        End Get
        Set(ByVal value As Decimal)
            _CP_VERSION = value
        End Set
    End Property

    Private _IC As Decimal

    Public Property IC() As Decimal
        Get
            Return _IC
        End Get
        Set(ByVal value As Decimal)
            _IC = value
        End Set
    End Property

    Private _ICNODE As Decimal

    Public Property ICNODE() As Decimal
        Get
            Return _ICNODE
        End Get
        Set(ByVal value As Decimal)
            _ICNODE = value
        End Set
    End Property

    Private _IINODE As Decimal

    Public Property IINODE() As Decimal
        Get
            Return _IINODE
        End Get
        Set(ByVal value As Decimal)
            _IINODE = value
        End Set
    End Property

    Private _SHORT_DESCRIPTION As String

    Public Property SHORT_DESCRIPTION() As String
        Get
            Return _SHORT_DESCRIPTION
        End Get
        Set(ByVal value As String)
            _SHORT_DESCRIPTION = value
        End Set
    End Property

    ''' <summary>
    ''' QUANTITY and STRING_QUANTITY are separate fields; neither setter updates the other, so code
    ''' that changes one must set the other itself if both should agree. Only STRING_QUANTITY
    ''' carries IgnoreTrack.
    ''' </summary>
    Private _QUANTITY As Double?

    Public Property QUANTITY() As Double?
        Get
            Return _QUANTITY
        End Get
        Set(ByVal value As Double?)
            _QUANTITY = value
        End Set
    End Property

    Private _STRING_QUANTITY As String

    <IgnoreTrack>
    Public Property STRING_QUANTITY() As String
        Get
            Return _STRING_QUANTITY
        End Get
        Set(ByVal value As String)
            _STRING_QUANTITY = value
        End Set
    End Property


    Private _ORDER_NUMBER As Nullable(Of Decimal)

    Public Property ORDER_NUMBER() As Nullable(Of Decimal)
        Get
            Return _ORDER_NUMBER
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _ORDER_NUMBER = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so an unset parent stays Nothing rather than 0; marked IgnoreTrack, unlike
    ''' ORDER_NUMBER above it.
    ''' </summary>
    Private _PARENT_IDENTIFIER As Nullable(Of Decimal)

    <IgnoreTrack>
    Public Property PARENT_IDENTIFIER() As Nullable(Of Decimal)
        Get
            Return _PARENT_IDENTIFIER
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _PARENT_IDENTIFIER = value
        End Set
    End Property

    ''' <summary>
    ''' DECLARED is a plain Boolean, so unlike LOG_HS it has no third, unset state and defaults to
    ''' False.
    ''' </summary>
    Private _DECLARED As Boolean

    Public Property DECLARED() As Boolean
        Get
            Return _DECLARED
        End Get
        Set(ByVal value As Boolean)
            _DECLARED = value
        End Set
    End Property

    ''' <summary>
    ''' Stored form of the LOG_HS flag: the description text of a NullableBool value. It is marked
    ''' Obsolete and its setter is Protected, so outside code gets a compiler warning when reading
    ''' it and can write it only through LOG_HS.
    ''' </summary>
    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR() As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view over LOG_HS_STR with no field of its own: the getter converts the stored text
    ''' with EdmFunctions.ConvertNullableBool and the setter stores value.GetDescription(). Writing
    ''' either property therefore changes what the other returns.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property


    ''' <summary>
    ''' The setter accepts any value while mWHAT differs from the RNDV_FM_COMP description. Once
    ''' mWHAT holds that text, later assignments are dropped without error. For example, assigning
    ''' "A", then that description, then "B" leaves WHAT equal to the description.
    ''' </summary>
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set
            If mWHAT <> Common.Enums.What.RNDV_FM_COMP.GetDescription() Then mWHAT = Value
        End Set
    End Property

    ''' <summary>
    ''' Private storage behind WHAT, so outside code can only reach it through the guard in WHAT's
    ''' setter.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the entity itself, so code going through IHasAuditableEntity reads and writes the
    ''' same WHAT, TR_SEQ, EV_SEQ and EnableHistory stored on this instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Text form comes from RnDConnection.GetStringFunction, which receives the whole instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Navigation properties to the related RndvFmMat and RndvRq; both are Overridable, so a
    ''' derived type can override them.
    ''' </summary>
    Public Overridable Property RndvFmMat() As RndvFmMat
    Public Overridable Property RndvRq() As RndvRq
End Class
''' <summary>
''' Columns of one RndvFmCPs record with its own history types; EntityKey marks RQ, PR, PR_SEQ and
''' MAT with ordinals 1, 2, 5 and 9, which follow declaration order but are not consecutive.
''' </summary>
<HistoryTable(GetType(RndvFmCPsHs))>
<HistoryDetails(GetType(RndvFmCPsHsDetails))>
Public Class RndvFmCPs
    Inherits BaseEntity
    Implements IEventRules, RnDc.IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' As in RndvFmComp, history starts enabled for each new instance.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub

    Private _RQ As Decimal
    <EntityKey(1)>
    Public Property RQ() As Decimal
        Get
            Return _RQ
        End Get
        Set(ByVal value As Decimal)
            _RQ = value
        End Set
    End Property

    Private _PR As Decimal
    <EntityKey(2)>
    Public Property PR() As Decimal
        Get
            Return _PR
        End Get
        Set(ByVal value As Decimal)
            _PR = value
        End Set
    End Property

    ''' <summary>
    ''' PR_VERSION carries no EntityKey, so two rows that differ only in PR_VERSION have identical
    ''' key-marked values.
    ''' </summary>
    Private _PR_VERSION As Decimal

    Public Property PR_VERSION() As Decimal
        Get
            Return _PR_VERSION
        End Get
        Set(ByVal value As Decimal)
            _PR_VERSION = value
        End Set
    End Property

    Private _HEADER As String

    Public Property HEADER() As String
        Get
            Return _HEADER
        End Get
        Set(ByVal value As String)
            _HEADER = value
        End Set
    End Property

    Private _PR_SEQ As Decimal
    <EntityKey(5)>
    Public Property PR_SEQ() As Decimal
        Get
            Return _PR_SEQ
        End Get
        Set(ByVal value As Decimal)
            _PR_SEQ = value
        End Set
    End Property

    Private _IC As Decimal

    Public Property IC() As Decimal
        Get
            Return _IC
        End Get
        Set(ByVal value As Decimal)
            _IC = value
        End Set
    End Property

    Private _ICNODE As Decimal

    Public Property ICNODE() As Decimal
        Get
            Return _ICNODE
        End Get
        Set(ByVal value As Decimal)
            _ICNODE = value
        End Set
    End Property

    Private _IINODE As Decimal

    Public Property IINODE() As Decimal
        Get
            Return _IINODE
        End Get
        Set(ByVal value As Decimal)
            _IINODE = value
        End Set
    End Property

    Private _MAT As Decimal
    <EntityKey(9)>
    Public Property MAT() As Decimal
        Get
            Return _MAT
        End Get
        Set(ByVal value As Decimal)
            _MAT = value
        End Set
    End Property

    Private _SHORT_DESCRIPTION As String

    ''' <summary>
    ''' SHORT_DESCRIPTION, QUANTITY and CONTRIBUTED_QUANTITY all carry IgnoreTrack in this class,
    ''' whereas RndvFmComp marks neither its SHORT_DESCRIPTION nor its QUANTITY.
    ''' </summary>
    <IgnoreTrack>
    Public Property SHORT_DESCRIPTION() As String
        Get
            Return _SHORT_DESCRIPTION
        End Get
        Set(ByVal value As String)
            _SHORT_DESCRIPTION = value
        End Set
    End Property

    Private _QUANTITY As Double?

    <IgnoreTrack>
    Public Property QUANTITY() As Double?
        Get
            Return _QUANTITY
        End Get
        Set(ByVal value As Double?)
            _QUANTITY = value
        End Set
    End Property


    ''' <summary>
    ''' Independent of QUANTITY: either may be Nothing, and neither setter relates one to the other.
    ''' </summary>
    Private _CONTRIBUTED_QUANTITY As Double?

    <IgnoreTrack>
    Public Property CONTRIBUTED_QUANTITY() As Double?
        Get
            Return _CONTRIBUTED_QUANTITY
        End Get
        Set(ByVal value As Double?)
            _CONTRIBUTED_QUANTITY = value
        End Set
    End Property


    Private _UNIT As String

    Public Property UNIT() As String
        Get
            Return _UNIT
        End Get
        Set(ByVal value As String)
            _UNIT = value
        End Set
    End Property

    Private _FORMAT As String

    Public Property FORMAT() As String
        Get
            Return _FORMAT
        End Get
        Set(ByVal value As String)
            _FORMAT = value
        End Set
    End Property


    ''' <summary>
    ''' FORMULA, FORMAT and VALUE_S are stored exactly as assigned; nothing in this class evaluates
    ''' FORMULA or applies FORMAT to VALUE_S.
    ''' </summary>
    Private _FORMULA As String

    Public Property FORMULA() As String
        Get
            Return _FORMULA
        End Get
        Set(ByVal value As String)
            _FORMULA = value
        End Set
    End Property

    Private _VALUE_S As String

    Public Property VALUE_S() As String
        Get
            Return _VALUE_S
        End Get
        Set(ByVal value As String)
            _VALUE_S = value
        End Set
    End Property

    ''' <summary>
    ''' Same stored-text pattern as RndvFmComp's LOG_HS_STR: Obsolete, with a protected setter, and
    ''' written through LOG_HS.
    ''' </summary>
    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR() As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts LOG_HS_STR in both directions through ConvertNullableBool and GetDescription, with
    ''' no separate state.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' The guard compares against the RNDV_FM_COMP description here as well, so this WHAT locks
    ''' under exactly the same condition as RndvFmComp's.
    ''' </summary>
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set
            If mWHAT <> Common.Enums.What.RNDV_FM_COMP.GetDescription() Then mWHAT = Value
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity serves as its own auditable object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Only a material navigation here; this class has no RndvRq navigation.
    ''' </summary>
    Public Overridable Property RndvFmMat() As RndvFmMat
End Class
''' <summary>
''' Columns of one RndvFmFavorite record, which also implements IHasSequence. EntityKey marks only
''' RQ (1) and UNIQUE_ID (2); MAT is an ordinary property here, unlike in the other two classes.
''' </summary>
<HistoryTable(GetType(RndvFmFavoriteHs))>
<HistoryDetails(GetType(RndvFmFavoriteHsDetails))>
Public Class RndvFmFavorite
    Inherits BaseEntity
    Implements IEventRules, RnDc.IEntity, IAuditable, IHasAuditableEntity, IHasSequence

    ''' <summary>
    ''' History starts enabled for each new instance, as in the other classes.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub

    Private _RQ As Decimal
    <EntityKey(1)>
    Public Property RQ() As Decimal
        Get
            Return _RQ
        End Get
        Set(ByVal value As Decimal)
            _RQ = value
        End Set
    End Property

    Private _UNIQUE_ID As Decimal
    <EntityKey(2)>
    Public Property UNIQUE_ID() As Decimal
        Get
            Return _UNIQUE_ID
        End Get
        Set(ByVal value As Decimal)
            _UNIQUE_ID = value
        End Set
    End Property

    Private _MAT As Decimal

    Public Property MAT() As Decimal
        Get
            Return _MAT
        End Get
        Set(ByVal value As Decimal)
            _MAT = value
        End Set
    End Property

    Private _ITEM As String

    Public Property ITEM() As String
        Get
            Return _ITEM
        End Get
        Set(ByVal value As String)
            _ITEM = value
        End Set
    End Property

    Private _TYPE As String

    Public Property TYPE() As String
        Get
            Return _TYPE
        End Get
        Set(ByVal value As String)
            _TYPE = value
        End Set
    End Property

    Private _TITLE As String

    Public Property TITLE() As String
        Get
            Return _TITLE
        End Get
        Set(ByVal value As String)
            _TITLE = value
        End Set
    End Property

    Private _FIELD_TITLE As String

    Public Property FIELD_TITLE() As String
        Get
            Return _FIELD_TITLE
        End Get
        Set(ByVal value As String)
            _FIELD_TITLE = value
        End Set
    End Property

    ''' <summary>
    ''' KEY is an ordinary string property and carries no EntityKey attribute.
    ''' </summary>
    Private _KEY As String

    Public Property KEY() As String
        Get
            Return _KEY
        End Get
        Set(ByVal value As String)
            _KEY = value
        End Set
    End Property

    ''' <summary>
    ''' Stored text for the AS_GAUGER flag. It is Obsolete with a protected setter, so outside code
    ''' writes it only through AS_GAUGER.
    ''' </summary>
    Private _AS_GAUGER_STR As String
    <Obsolete>
    Public Property AS_GAUGER_STR() As String
        Get
            Return _AS_GAUGER_STR
        End Get
        Protected Set(ByVal value As String)
            _AS_GAUGER_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Reads AS_GAUGER_STR through ConvertNullableBool and writes the value's GetDescription text
    ''' back into it.
    ''' </summary>
    Public Property AS_GAUGER As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(AS_GAUGER_STR)
        End Get
        Set(ByVal value As NullableBool)
            AS_GAUGER_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' MIN and MAX may each be Nothing independently; the setters store what they are given and
    ''' never compare the two bounds.
    ''' </summary>
    Private _MIN As Nullable(Of Decimal)

    Public Property MIN() As Nullable(Of Decimal)
        Get
            Return _MIN
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _MIN = value
        End Set
    End Property

    Private _MAX As Nullable(Of Decimal)

    Public Property MAX() As Nullable(Of Decimal)
        Get
            Return _MAX
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _MAX = value
        End Set
    End Property

    ''' <summary>
    ''' Stored text for IS_ALWAYS_SELECTED, following the same Obsolete, protected-setter pattern.
    ''' </summary>
    Private _IS_ALWAYS_SELECTED_STR As String
    <Obsolete>
    Public Property IS_ALWAYS_SELECTED_STR() As String
        Get
            Return _IS_ALWAYS_SELECTED_STR
        End Get
        Protected Set(ByVal value As String)
            _IS_ALWAYS_SELECTED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts IS_ALWAYS_SELECTED_STR in both directions, so the flag has exactly one stored copy.
    ''' </summary>
    Public Property IS_ALWAYS_SELECTED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(IS_ALWAYS_SELECTED_STR)
        End Get
        Set(ByVal value As NullableBool)
            IS_ALWAYS_SELECTED_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Stored text for LOG_HS, kept in the same form as in the other two classes.
    ''' </summary>
    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR() As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Typed wrapper over LOG_HS_STR, converting through ConvertNullableBool and GetDescription.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Accepts assignments until mWHAT equals the RNDV_FM_COMP description, then ignores them, as
    ''' in the other classes.
    ''' </summary>
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set
            If mWHAT <> Common.Enums.What.RNDV_FM_COMP.GetDescription() Then mWHAT = Value
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the instance itself, so audit values set through either interface live on this
    ''' object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable navigation to the related RndvRq; this class has no RndvFmMat navigation.
    ''' </summary>
    Public Overridable Property RndvRq() As RndvRq

    ''' <summary>
    ''' Delegates the text form to RnDConnection.GetStringFunction, passing the whole entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
