' Holds one row of column display settings, marked with EntityKey positions on RQ, LY, LY_VERSION
' and SEQ. The class is its own IAuditable record, and it also carries language entities for the
' localizable DISP_TITLE. Each enum-typed setting reads and writes a protected, Obsolete string
' twin. The string is turned back into the enum by a Convert* extension on read and filled by
' GetDescription on write. One delegate field is reached through both AddLanguageInstanceDelegate
' and the private UpdateLanguageInstanceDelegate. Whether that field is set decides where
' DISP_TITLE reads from and writes to.
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Interfaces
Imports System.Collections.Generic
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums
Imports RnD.Common.History
Imports RnD.Common.MetaData

<HistoryTable(GetType(RndvFmLyDetailsHs)), HistoryDetails(GetType(RndvFmLyDetailsHsDetails))>
Partial Public Class RndvFmLyDetails
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements RnD.Common.History.IAuditable


    Implements IEventRules
    Implements IHasLanguageEntity

    ''' <summary>
    ''' History is switched on for every new instance, and the language collection is created here
    ''' so that LanguageView and AttachLanguageEntity work before anything is loaded.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
        ' A HashSet does not add an item that is already equal to one it holds, so attaching the
        ' same language entity twice keeps one copy.
        Me.RndvFmLyDetailsLang = New HashSet(Of RndvFmLyDetailsLang)
    End Sub

    ''' <summary>
    ''' Reads depend on the language delegate. With a delegate set, the getter returns the last
    ''' value given to this setter, kept in DISP_TITLE_COMPUTED. Without one, it returns the stored
    ''' DISP_TITLE_MAIN.
    ''' </summary>
    <IgnoreTrack()>
    Public Property DISP_TITLE() As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DISP_TITLE_COMPUTED
            Else
                Return DISP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalized, so assigning "   " or "" stores Nothing on either path.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata for DISP_TITLE is looked up by class and property name. Single
                ' throws unless exactly one localizable property of that name is registered for
                ' RndvFmLyDetails, so renaming the property breaks this call.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvFmLyDetails").Single(Function(x) x.Name = "DISP_TITLE"), value, Me)
            Else
                DISP_TITLE_MAIN = value
            End If
            ' DISP_TITLE_COMPUTED is updated on both paths, which is what the getter returns while
            ' a delegate is attached.
            DISP_TITLE_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' The auto-property's backing field _AddLanguageInstanceDelegate is the same field that
    ''' UpdateLanguageInstanceDelegate reads and writes. Setting either property therefore switches
    ''' DISP_TITLE to the delegate path.
    ''' </summary>
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property
    ''' <summary>
    ''' ToList builds a new list on each call, so adding to or removing from the result does not
    ''' change RndvFmLyDetailsLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            'return list of entity representations
            Return Me.RndvFmLyDetailsLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property
    ''' <summary>
    ''' A Nothing argument is ignored. Any other entity is added to a collection typed for
    ''' RndvFmLyDetailsLang, so it is converted to that type at run time.
    ''' </summary>
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then
            Exit Sub
        End If
        Me.RndvFmLyDetailsLang.Add(aLangEntity)
    End Sub


    ''' <summary>
    ''' RQ, LY, LY_VERSION and SEQ carry EntityKey positions 1 to 4 in that order, and none of them
    ''' has IgnoreTrack.
    ''' </summary>
    Private _RQ As Decimal
    <EntityKey(1)>
    Property RQ As Decimal
        Get
            Return _RQ
        End Get
        Set(value As Decimal)
            _RQ = value
        End Set
    End Property

    Private _LY As Decimal
    <EntityKey(2)>
    Property LY As Decimal
        Get
            Return _LY
        End Get
        Set(value As Decimal)
            _LY = value
        End Set
    End Property

    Private _LY_VERSION As Decimal
    <EntityKey(3)>
    Property LY_VERSION As Decimal
        Get
            Return _LY_VERSION
        End Get
        Set(value As Decimal)
            _LY_VERSION = value
        End Set
    End Property

    Private _SEQ As Decimal
    <EntityKey(4)>
    Property SEQ As Decimal
        Get
            Return _SEQ
        End Get
        Set(value As Decimal)
            _SEQ = value
        End Set
    End Property

    Private _COL_ID As String
    <IgnoreTrack()>
    Property COL_ID As String
        Get
            Return _COL_ID
        End Get
        Set(value As String)
            _COL_ID = value
        End Set
    End Property

    Private _COL_TP As String
    <IgnoreTrack()>
    Property COL_TP As String
        Get
            Return _COL_TP
        End Get
        Set(value As String)
            _COL_TP = value
        End Set
    End Property

    Private _COL_LEN As Decimal
    <IgnoreTrack()>
    Property COL_LEN As Decimal
        Get
            Return _COL_LEN
        End Get
        Set(value As Decimal)
            _COL_LEN = value
        End Set
    End Property

    ''' <summary>
    ''' DISP_TITLE_COMPUTED and DISP_TITLE_MAIN have protected setters, so outside code changes them
    ''' only through DISP_TITLE.
    ''' </summary>
    Private _DISP_TITLE_COMPUTED As String
    <Obsolete()>
    Property DISP_TITLE_COMPUTED As String
        Get
            Return _DISP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DISP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _DISP_TITLE_MAIN As String
    <Obsolete()>
    Property DISP_TITLE_MAIN As String
        Get
            Return _DISP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DISP_TITLE_MAIN = value
        End Set
    End Property

    Private _DISP_STYLE As Nullable(Of Decimal)
    <IgnoreTrack()>
    Property DISP_STYLE As Nullable(Of Decimal)
        Get
            Return _DISP_STYLE
        End Get
        Set(value As Nullable(Of Decimal))
            _DISP_STYLE = value
        End Set
    End Property

    ''' <summary>
    ''' This Obsolete string and each later *_STR property follow one pattern. The protected setter
    ''' keeps outside code on the enum wrapper, and the wrapper's getter converts the stored text
    ''' back to an enum each time it is read.
    ''' </summary>
    Private _DSP_TP_STR As String
    <Obsolete()>
    Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(value As String)
            _DSP_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Writing a DisplayType stores its GetDescription text in DSP_TP_STR, and reading converts
    ''' that text back with ConvertDisplayType. The value therefore survives only as its
    ''' description.
    ''' </summary>
    Public Property DSP_TP() As DisplayType
        Get
            Return DSP_TP_STR.ConvertDisplayType()
        End Get
        Set(value As DisplayType)
            DSP_TP_STR = value.GetDescription()
        End Set
    End Property

    Private _DISP_WIDTH As Decimal
    <IgnoreTrack()>
    Property DISP_WIDTH As Decimal
        Get
            Return _DISP_WIDTH
        End Get
        Set(value As Decimal)
            _DISP_WIDTH = value
        End Set
    End Property

    ''' <summary>
    ''' DISP_FORMAT, COL_ORDER, COL_ASC, COL_AGGREGATE and DEFAULT_FORMULA carry no IgnoreTrack
    ''' attribute, unlike the surrounding display columns.
    ''' </summary>
    Private _DISP_FORMAT As String
    Property DISP_FORMAT As String
        Get
            Return _DISP_FORMAT
        End Get
        Set(value As String)
            _DISP_FORMAT = value
        End Set
    End Property

    Private _COL_ORDER As Decimal
    Property COL_ORDER As Decimal
        Get
            Return _COL_ORDER
        End Get
        Set(value As Decimal)
            _COL_ORDER = value
        End Set
    End Property

    Private _COL_ASC As String
    Property COL_ASC As String
        Get
            Return _COL_ASC
        End Get
        Set(value As String)
            _COL_ASC = value
        End Set
    End Property

    Private _COL_ALIGNMENT_HEADER_STR As String
    <Obsolete()>
    Property COL_ALIGNMENT_HEADER_STR As String
        Get
            Return _COL_ALIGNMENT_HEADER_STR
        End Get
        Protected Set(value As String)
            _COL_ALIGNMENT_HEADER_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Header alignment and cell alignment are kept in separate strings, so setting one leaves the
    ''' other unchanged.
    ''' </summary>
    Public Property COL_ALIGNMENT_HEADER() As Alignment
        Get
            Return COL_ALIGNMENT_HEADER_STR.ConvertAlignment()
        End Get
        Set(value As Alignment)
            COL_ALIGNMENT_HEADER_STR = value.GetDescription()
        End Set
    End Property

    Private _COL_ALIGNMENT_STR As String
    <Obsolete()>
    Property COL_ALIGNMENT_STR As String
        Get
            Return _COL_ALIGNMENT_STR
        End Get
        Protected Set(value As String)
            _COL_ALIGNMENT_STR = value
        End Set
    End Property

    Public Property COL_ALIGNMENT() As Alignment
        Get
            Return COL_ALIGNMENT_STR.ConvertAlignment()
        End Get
        Set(value As Alignment)
            COL_ALIGNMENT_STR = value.GetDescription()
        End Set
    End Property

    Private _COL_HIDDEN_STR As String
    <Obsolete()>
    Property COL_HIDDEN_STR As String
        Get
            Return _COL_HIDDEN_STR
        End Get
        Protected Set(value As String)
            _COL_HIDDEN_STR = value
        End Set
    End Property

    ''' <summary>
    ''' COL_HIDDEN, COL_PROTECTED, COL_FROZEN, COL_RESIZABLE, COL_FILTER and LOG_HS share one
    ''' conversion pair: ConvertNullableBool on read and GetDescription on write.
    ''' </summary>
    Public Property COL_HIDDEN() As NullableBool
        Get
            Return COL_HIDDEN_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            COL_HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    Private _COL_PROTECTED_STR As String
    <Obsolete()>
    Property COL_PROTECTED_STR As String
        Get
            Return _COL_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _COL_PROTECTED_STR = value
        End Set
    End Property

    Public Property COL_PROTECTED() As NullableBool
        Get
            Return COL_PROTECTED_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            COL_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    Private _COL_FROZEN_STR As String
    <Obsolete()>
    Property COL_FROZEN_STR As String
        Get
            Return _COL_FROZEN_STR
        End Get
        Protected Set(value As String)
            _COL_FROZEN_STR = value
        End Set
    End Property

    Public Property COL_FROZEN() As NullableBool
        Get
            Return COL_FROZEN_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            COL_FROZEN_STR = value.GetDescription()
        End Set
    End Property

    Private _COL_RESIZABLE_STR As String
    <Obsolete()>
    Property COL_RESIZABLE_STR As String
        Get
            Return _COL_RESIZABLE_STR
        End Get
        Protected Set(value As String)
            _COL_RESIZABLE_STR = value
        End Set
    End Property

    Public Property COL_RESIZABLE() As NullableBool
        Get
            Return COL_RESIZABLE_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            COL_RESIZABLE_STR = value.GetDescription()
        End Set
    End Property

    Private _COL_FILTER_STR As String
    <Obsolete()>
    Property COL_FILTER_STR As String
        Get
            Return _COL_FILTER_STR
        End Get
        Protected Set(value As String)
            _COL_FILTER_STR = value
        End Set
    End Property

    Public Property COL_FILTER() As NullableBool
        Get
            Return COL_FILTER_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            COL_FILTER_STR = value.GetDescription()
        End Set
    End Property

    Private _COL_AGGREGATE As String
    Property COL_AGGREGATE As String
        Get
            Return _COL_AGGREGATE
        End Get
        Set(value As String)
            _COL_AGGREGATE = value
        End Set
    End Property

    Private _LOG_HS_STR As String
    <Obsolete()>
    Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    Public Property LOG_HS() As NullableBool
        Get
            Return LOG_HS_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _DEFAULT_FORMULA As String
    Property DEFAULT_FORMULA As String
        Get
            Return _DEFAULT_FORMULA
        End Get
        Set(value As String)
            _DEFAULT_FORMULA = value
        End Set
    End Property

    Private _mWHAT As String
    ''' <summary>
    ''' This is private storage for WHAT. The WHAT setter reads it to decide whether a new value may
    ''' replace the current one.
    ''' </summary>
    Private Property mWHAT() As String
        Get
            Return _mWHAT
        End Get
        Set(value As String)
            _mWHAT = value
        End Set
    End Property

    ''' <summary>
    ''' Once WHAT holds the VirtualEntityDeleted description, later assignments are dropped.
    ''' Setting VirtualEntityDeleted and then any other value leaves VirtualEntityDeleted in place.
    ''' </summary>
    Public Property WHAT() As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If (mWHAT <> Global.RnD.Common.Enums.What.VirtualEntityDeleted.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' WHAT_DESCRIPTION, TR_SEQ, EV_SEQ and EnableHistory are plain auto-properties that fill out
    ''' the IAuditable contract.
    ''' </summary>
    Public Property WHAT_DESCRIPTION() As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ() As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ

    Public Property EV_SEQ() As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory() As Boolean Implements RnD.Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' The entity is its own auditable record, so audit values written through AuditableEntity land
    ''' on this instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' These navigation properties are Overridable, so a derived type can supply their behavior.
    ''' </summary>
    Public Overridable Property RndvFmLy() As RndvFmLy

    Public Overridable Property RndvFmLyDetailsLang() As ICollection(Of RndvFmLyDetailsLang)

    Public Overridable Property RndvRq() As RndvRq


    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction rather than from this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
