' Holds one column definition of an RndvLy BOM header, keyed by LY, VERSION and SEQ and linked to
' its parent RndvLy and its translation rows. The display title goes through DISP_TITLE. That
' property writes to DISP_TITLE_MAIN, or passes the value to UpdateLanguageInstanceDelegate when
' one is set, and in both cases it keeps DISP_TITLE_COMPUTED in step. Display-type, alignment and
' flag columns are stored as strings and exposed as enums through EdmFunctions converters and
' GetDescription. The IAuditable members carry audit data, and WHAT stops changing once it holds
' the SYSTEM value.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' The history attributes name RndvLyHs and RndvLyHsDetails, the same history types used by
''' RndvLyDetails.
''' </summary>
<HistoryTable(GetType(RndvLyHs)), HistoryDetails(GetType(RndvLyHsDetails))>
Public Class RndvLyBomHeaderDetails
    Inherits BaseEntity
    Implements IHasLanguageEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity

    ''' <summary>
    ''' History is switched on and the translation set is created here, so AttachLanguageEntity and
    ''' LanguageView work on a new instance before anything else assigns the collection.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
        Me.RndvLyBomHeaderDetailsLang = New HashSet(Of RndvLyBomHeaderDetailsLang)()
    End Sub


#Region "Language"

    ''' <summary>
    ''' The getter picks its source from the delegate. With a delegate it returns
    ''' DISP_TITLE_COMPUTED, the last value written through this setter. Without one it returns
    ''' DISP_TITLE_MAIN.
    ''' </summary>
    <IgnoreTrack()> Public Property DISP_TITLE As String
        Get
            'If this langcache is NOTHING means we are using the default language
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DISP_TITLE_COMPUTED
            Else
                Return DISP_TITLE_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Blank input is normalized, so a value such as "   " is stored and passed on as
            ' Nothing rather than as whitespace.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless LanguageMetadataCache holds exactly one localizable
                ' property named DISP_TITLE for this class. The delegate receives that metadata,
                ' the value and this entity, so it can place the text in the right translation
                ' row.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvLyBomHeaderDetails)).Single(Function(x) x.Name = NameOf(DISP_TITLE)), value, Me)
            Else
                DISP_TITLE_MAIN = value
            End If

            ' This runs in both branches, so in language mode the getter returns what was just
            ' written even though DISP_TITLE_MAIN was left untouched.
            DISP_TITLE_COMPUTED = value 'SET so that we can track changes
        End Set
    End Property

    ''' <summary>
    ''' The delegate is excluded from serialization. Whether it is set is the only switch between
    ''' default-language and translated behaviour.
    ''' </summary>
    <IgnoreSerialization()> Public Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' A new list is built on each read, so adding to or removing from the result does not
            ' change RndvLyBomHeaderDetailsLang.
            Return Me.RndvLyBomHeaderDetailsLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property


    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored. Any other object is converted to RndvLyBomHeaderDetailsLang when
        ' added, so it must be of that type.
        If aLangEntity IsNot Nothing Then
            Me.RndvLyBomHeaderDetailsLang.Add(aLangEntity)
        End If
    End Sub


#End Region

    ''' <summary>
    ''' The three EntityKey attributes give the key order LY, VERSION, SEQ.
    ''' </summary>
    <EntityKey(1)> Public Property LY As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal
    <EntityKey(3)> Public Property SEQ As Decimal
    Public Property COL_ID As String
    Public Property COL_TP As String
    Public Property COL_LEN As Decimal

    Private _DISP_TITLE_COMPUTED As String
    ''' <summary>
    ''' DISP_TITLE_COMPUTED and DISP_TITLE_MAIN have protected setters, so outside code can change
    ''' the title only through DISP_TITLE.
    ''' </summary>
    <Obsolete("Use DISP_TITLE instead that covers language aspect.")>
    Public Property DISP_TITLE_COMPUTED As String
        Get
            Return _DISP_TITLE_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DISP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _DISP_TITLE_MAIN As String
    <Obsolete("Use DISP_TITLE instead that covers language aspect.")>
    Public Property DISP_TITLE_MAIN As String
        Get
            Return _DISP_TITLE_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DISP_TITLE_MAIN = value
        End Set
    End Property

    Public Property DISP_STYLE As Decimal?

    Private _DSP_TP_STR As String
    <Obsolete("Use DSP_TP instead that return enum DisplayType")>
    Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(ByVal value As String)
            _DSP_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The stored column is the string. Each read converts it with EdmFunctions.ConvertDisplayType,
    ''' and each write stores the enum's description text, not its name or number.
    ''' </summary>
    Public Property DSP_TP As DisplayType
        Get
            Return EdmFunctions.ConvertDisplayType(Me.DSP_TP_STR)
        End Get
        Set(ByVal value As DisplayType)
            Me.DSP_TP_STR = value.GetDescription
        End Set
    End Property

    Public Property DISP_WIDTH As Decimal
    Public Property DISP_FORMAT As String
    Public Property COL_ORDER As Decimal
    Public Property COL_ASC As String

    Private _COL_ALIGNMENT_HEADER_STR As String
    <Obsolete("Use COL_ALIGNMENT_HEADER instead that return enum Alignment")>
    Public Property COL_ALIGNMENT_HEADER_STR As String
        Get
            Return _COL_ALIGNMENT_HEADER_STR
        End Get
        Protected Set(ByVal value As String)
            _COL_ALIGNMENT_HEADER_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Same string-backed pattern as DSP_TP, converting through EdmFunctions.ConvertAlignment.
    ''' </summary>
    Public Property COL_ALIGNMENT_HEADER As Alignment
        Get
            Return EdmFunctions.ConvertAlignment(Me.COL_ALIGNMENT_HEADER_STR)
        End Get
        Set(ByVal value As Alignment)
            Me.COL_ALIGNMENT_HEADER_STR = value.GetDescription
        End Set
    End Property

    Private _COL_ALIGNMENT_STR As String
    <Obsolete("Use COL_ALIGNMENT instead that return enum Alignment")>
    Public Property COL_ALIGNMENT_STR As String
        Get
            Return _COL_ALIGNMENT_STR
        End Get
        Protected Set(ByVal value As String)
            _COL_ALIGNMENT_STR = value
        End Set
    End Property
    Public Property COL_ALIGNMENT As Alignment
        Get
            Return EdmFunctions.ConvertAlignment(Me.COL_ALIGNMENT_STR)
        End Get
        Set(ByVal value As Alignment)
            Me.COL_ALIGNMENT_STR = value.GetDescription
        End Set
    End Property

    Private _COL_HIDDEN_STR As String
    <Obsolete("Use COL_HIDDEN instead that return enum NullableBool")>
    Public Property COL_HIDDEN_STR As String
        Get
            Return _COL_HIDDEN_STR
        End Get
        Protected Set(ByVal value As String)
            _COL_HIDDEN_STR = value
        End Set
    End Property
    ''' <summary>
    ''' COL_HIDDEN, COL_PROTECTED, COL_FROZEN, COL_RESIZABLE and COL_FILTER all store a description
    ''' string and read it back through EdmFunctions.ConvertNullableBool.
    ''' </summary>
    Public Property COL_HIDDEN As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.COL_HIDDEN_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.COL_HIDDEN_STR = value.GetDescription
        End Set
    End Property

    Private _COL_PROTECTED_STR As String
    <Obsolete("Use COL_PROTECTED instead that return enum NullableBool")>
    Public Property COL_PROTECTED_STR As String
        Get
            Return _COL_PROTECTED_STR
        End Get
        Protected Set(ByVal value As String)
            _COL_PROTECTED_STR = value
        End Set
    End Property
    Public Property COL_PROTECTED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.COL_PROTECTED_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.COL_PROTECTED_STR = value.GetDescription
        End Set
    End Property

    Private _COL_FROZEN_STR As String
    <Obsolete("Use COL_FROZEN instead that return enum NullableBool")>
    Public Property COL_FROZEN_STR As String
        Get
            Return _COL_FROZEN_STR
        End Get
        Protected Set(ByVal value As String)
            _COL_FROZEN_STR = value
        End Set
    End Property
    Public Property COL_FROZEN As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.COL_FROZEN_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.COL_FROZEN_STR = value.GetDescription
        End Set
    End Property

    Private _COL_RESIZABLE_STR As String
    <Obsolete("Use COL_RESIZABLE instead that return enum IsDefault")>
    Public Property COL_RESIZABLE_STR As String
        Get
            Return _COL_RESIZABLE_STR
        End Get
        Protected Set(ByVal value As String)
            _COL_RESIZABLE_STR = value
        End Set
    End Property
    Public Property COL_RESIZABLE As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.COL_RESIZABLE_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.COL_RESIZABLE_STR = value.GetDescription
        End Set
    End Property

    Private _COL_FILTER_STR As String
    <Obsolete("Use COL_FILTER instead that return enum NullableBool")>
    Public Property COL_FILTER_STR As String
        Get
            Return _COL_FILTER_STR
        End Get
        Protected Set(ByVal value As String)
            _COL_FILTER_STR = value
        End Set
    End Property
    Public Property COL_FILTER As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.COL_FILTER_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.COL_FILTER_STR = value.GetDescription
        End Set
    End Property

    Public Property COL_AGGREGATE As String
    ''' <summary>
    ''' POS_X and POS_Y are nullable and appear in this class but not in RndvLyDetails.
    ''' </summary>
    Public Property POS_X As Decimal?
    Public Property POS_Y As Decimal?

    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the SYSTEM description, later writes are dropped. Setting SYSTEM and
            ' then another value leaves SYSTEM in place.
            If mWHAT = EnumExtensions.GetDescription(Common.Enums.What.SYSTEM) Then Return
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory() As Boolean Implements Common.History.IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own audit record, so callers of IHasAuditableEntity read the WHAT,
            ' TR_SEQ and EV_SEQ values above directly.
            Return Me
        End Get
    End Property

    'Cureent DV_CODE this line item is belong to
    Public Overridable Property RndvLy() As RndvLy

    'Language translated from current language to refereing language_code
    Public Overridable Property RndvLyBomHeaderDetailsLang() As ICollection(Of RndvLyBomHeaderDetailsLang)

    Public Overrides Function ToString() As String
        ' Text output is left entirely to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
