' Holds one column definition of an RndvLy layout, keyed by LY, VERSION and SEQ, with a parent
' RndvLy and a set of translation rows. Title reads and writes go through DISP_TITLE. When
' UpdateLanguageInstanceDelegate is set, the title goes to the translations through that delegate;
' otherwise it goes to DISP_TITLE_MAIN, and DISP_TITLE_COMPUTED mirrors the last write either way.
' Columns kept as strings are read and written as DisplayType, Alignment or NullableBool through
' EdmFunctions and GetDescription. Audit fields implement IAuditable, and WHAT is locked once set
' to the SYSTEM value.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' The history table and details types are shared with RndvLyBomHeaderDetails.
''' </summary>
<HistoryTable(GetType(RndvLyHs)), HistoryDetails(GetType(RndvLyHsDetails))>
Public Class RndvLyDetails
    Inherits BaseEntity
    Implements IHasLanguageEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity

    ''' <summary>
    ''' The constructor enables history and starts with an empty translation set, so language attach
    ''' and view calls have a collection to use.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
        Me.RndvLyDetailsLang = New HashSet(Of RndvLyDetailsLang)()
    End Sub


#Region "Language"

    ''' <summary>
    ''' Reads depend on whether a delegate is present. Translated mode returns DISP_TITLE_COMPUTED
    ''' and default mode returns DISP_TITLE_MAIN.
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
            ' Empty or whitespace-only titles become Nothing before either branch runs.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' This lookup fails unless exactly one localizable property named DISP_TITLE is
                ' registered under RndvLyDetails. The delegate then decides where the translated
                ' text is stored.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvLyDetails)).Single(Function(x) x.Name = NameOf(DISP_TITLE)), value, Me)
            Else
                DISP_TITLE_MAIN = value
            End If

            ' DISP_TITLE_COMPUTED is written after either branch, so a read in translated mode
            ' returns the new value while DISP_TITLE_MAIN keeps the default-language text.
            DISP_TITLE_COMPUTED = value 'SET so that we can track changes
        End Set
    End Property

    ''' <summary>
    ''' The delegate is never serialized. Its presence alone selects translated behaviour.
    ''' </summary>
    <IgnoreSerialization()> Public Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Each call returns a fresh list copy, so changes to it do not reach
            ' RndvLyDetailsLang.
            Return Me.RndvLyDetailsLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property


    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is skipped. Other arguments must be RndvLyDetailsLang instances to be
        ' added to the typed collection.
        If aLangEntity IsNot Nothing Then
            Me.RndvLyDetailsLang.Add(aLangEntity)
        End If
    End Sub


#End Region

    ''' <summary>
    ''' The key is composite, ordered LY, VERSION, SEQ.
    ''' </summary>
    <EntityKey(1)> Public Property LY As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal
    <EntityKey(3)> Public Property SEQ As Decimal
    Public Property COL_ID As String
    Public Property COL_TP As String
    Public Property COL_LEN As Decimal

    Private _DISP_TITLE_COMPUTED As String
    ''' <summary>
    ''' Both title backing properties have protected setters, so DISP_TITLE is the public way to
    ''' change them.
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
    ''' Each read parses DSP_TP_STR with EdmFunctions.ConvertDisplayType, and each write stores the
    ''' enum's GetDescription text in that string.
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
    ''' The header and cell alignment pairs follow the same pattern, using
    ''' EdmFunctions.ConvertAlignment.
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
    ''' The five NullableBool flags each keep a description string and convert it on every read.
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

    ''' <summary>
    ''' This class has no POS_X or POS_Y columns, unlike RndvLyBomHeaderDetails.
    ''' </summary>
    Public Property COL_AGGREGATE As String

    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' A WHAT equal to the SYSTEM description cannot be overwritten. Any later assignment
            ' returns without effect.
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
            ' This entity returns itself as its auditable entity.
            Return Me
        End Get
    End Property

    'Cureent DV_CODE this line item is belong to
    Public Overridable Property RndvLy() As RndvLy

    'Language translated from current language to refereing language_code
    Public Overridable Property RndvLyDetailsLang() As ICollection(Of RndvLyDetailsLang)

    Public Overrides Function ToString() As String
        ' ToString delegates to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
