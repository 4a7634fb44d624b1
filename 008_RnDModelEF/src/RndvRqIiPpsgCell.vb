' Defines two auditable entity classes for a row and the cells that belong to it. Both share the
' key values RQ, IC, ICNODE, IINODE and PR_SEQ, and each returns itself as its own auditable
' entity. Localized text is held in a pair of backing columns, one ending in _MAIN and one ending
' in _COMPUTED. Each public getter reads the _COMPUTED column when AddLanguageInstanceDelegate is
' set and the _MAIN column otherwise. Setters turn blank or whitespace-only text into Nothing.
' Only the cell's VALUE_S setter passes writes through the delegate; the other setters write the
' _MAIN column directly.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations
Imports RnD.Model.EF.Attributes

''' <summary>
''' Both classes name RndvRqIcHs as their history table but use different detail types, so cell and
''' row changes are stored in one table and told apart by their details.
''' </summary>
<HistoryTable(GetType(RndvRqIcHs)), HistoryDetails(GetType(RndvRqIiPpsgCellHsDetails))> _
Public Class RndvRqIiPpsgCell
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IHasAuditableEntity
    Implements RnD.Common.History.IAuditable
    Implements RnD.Common.Interfaces.IEventRules, RnD.Common.Interfaces.IHasLocalizableValue
    Implements RnD.Common.Interfaces.IPPSGCellEntityWithAttributes, RnD.Common.Interfaces.IHasPpsgInfoFieldParent
    Implements RnD.Common.Interfaces.IPPSGCellEntity, RnD.Common.Interfaces.IPPSGEntity


#Region "Constructors"

    Public Sub New()
        ' VALUE_S_COMPUTED still holds its default Nothing here, so the temp copy starts empty.
        ' Values loaded later reach the temp copy through the VALUE_S_COMPUTED setter.
        VALUE_S_COMPUTED_TEMP = VALUE_S_COMPUTED
        EnableHistory = True
        ' The set must exist before AttachLanguageEntity runs, because that method adds to it
        ' without checking for Nothing.
        RndvRqIiPpsgCellLang = New HashSet(Of RndvRqIiPpsgCellLang)()
    End Sub
#End Region

    ''' <summary>
    ''' Passes through to VALUE_S in both directions, so writes made through this interface member
    ''' take the same delegate or _MAIN route.
    ''' </summary>
    Public Property VALUE__S As String Implements RnD.Common.Interfaces.IPPSGCellEntityWithAttributes.VALUE_S
        Get
            Return VALUE_S
        End Get
        Set(value As String)
            VALUE_S = value
        End Set
    End Property

    <Filterable, IgnoreTrack> _
    Public Property LY_DSP_TITLE As String
        Get
            ' The setter below writes only LY_DSP_TITLE_MAIN. While a delegate is set, assigning
            ' "Title" leaves this getter returning the unchanged LY_DSP_TITLE_COMPUTED.
            Return If(AddLanguageInstanceDelegate Is Nothing, LY_DSP_TITLE_MAIN, LY_DSP_TITLE_COMPUTED)
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            LY_DSP_TITLE_MAIN = value
        End Set
    End Property
#Region "IHasPpsgInfoFieldParent"
    ''' <summary>
    ''' Format is a read-only mirror of this value for IEntityWithFormat, so changing the format
    ''' means setting InternalFormat.
    ''' </summary>
    Public Property InternalFormat As String Implements RnD.Common.Interfaces.IPPSGCellEntityWithAttributes.InternalFormat

    Public ReadOnly Property Format As String Implements IEntityWithFormat.FORMAT
        Get
            Return InternalFormat
        End Get
    End Property
#End Region

#Region "IHasLocalizableValue"
#Region "Hack Entity framework"
    ''' <summary>
    ''' VALUE_S returns this copy while a delegate is set. It lets a value just written through
    ''' VALUE_S be read back, because VALUE_S_COMPUTED can only be set from this class or a
    ''' subclass.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String

#End Region
    <IgnoreTrack> _
    Public Property VALUE_S As String Implements RnD.Common.Interfaces.IHasLocalizableValue.VALUE, RnD.Common.Interfaces.IPPSGCellEntity.VALUE_S
        Get
            Return If(AddLanguageInstanceDelegate Is Nothing, VALUE_S_MAIN, VALUE_S_COMPUTED_TEMP)
        End Get
        Set(value As String)
            ' An input of "  " becomes Nothing, so an empty or blank string is never stored or
            ' passed on.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless exactly one localizable property registered for this class
                ' is named VALUE_S. The delegate receives the metadata, the normalized value and
                ' this entity, so it can record the value against a language entry.
                AddLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties.Item("RndvRqIiPpsgCell").Single(Function(x) x.Name = "VALUE_S"), value, Me)
            Else
                VALUE_S_MAIN = value
            End If

            ' The copy is updated in both branches, so a later read with the delegate set returns
            ' this value rather than the loaded computed one.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property
    ''' <summary>
    ''' Whether this is set decides, for every localized getter in the class, whether _MAIN or
    ''' _COMPUTED is read.
    ''' </summary>
    <IgnoreSerialization> _
    Public Property AddLanguageInstanceDelegate As RnD.Common.Interfaces.AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of RnD.Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' A new list is built on each call, so adding to it does not change
            ' RndvRqIiPpsgCellLang; use AttachLanguageEntity instead.
            Return RndvRqIiPpsgCellLang.Cast(Of RnD.Common.Interfaces.ILanguageEntity).ToList()
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As RnD.Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' Nothing is ignored. DirectCast throws if the entity is not a RndvRqIiPpsgCellLang.
            ' The HashSet drops an entry that is equal to one it already holds.
            RndvRqIiPpsgCellLang.Add(DirectCast(aLangEntity, RndvRqIiPpsgCellLang))
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Key parts 1 to 5 are the same values that make up RndvRqIiPpsgRow's key, where PR_SEQ is
    ''' numbered 7. LY_SEQ, LY and LY_VERSION are not part of the key.
    ''' </summary>
    <EntityKey(1)> _
    Public Property RQ As Decimal
    <EntityKey(2)> _
    Public Property IC As Decimal
    <EntityKey(3)> _
    Public Property ICNODE As Decimal
    <EntityKey(4)> _
    Public Property IINODE As Decimal
    <EntityKey(5)> _
    Public Property PR_SEQ As Decimal
    Public Property LY_SEQ As Decimal Implements RnD.Common.Interfaces.IPPSGCellEntity.LY_SEQ
    Public Property LY As Decimal
    Public Property LY_VERSION As Decimal


    Private _LY_DSP_TITLE_MAIN As String
    ''' <summary>
    ''' The backing columns below have Protected setters, so outside code writes them only through
    ''' LY_DSP_TITLE and VALUE_S.
    ''' </summary>
    <Obsolete()> _
    Public Property LY_DSP_TITLE_MAIN As String
        Get
            Return _LY_DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _LY_DSP_TITLE_MAIN = value
        End Set
    End Property

    Private _LY_DSP_TITLE_COMPUTED As String
    <Obsolete()> _
    Public Property LY_DSP_TITLE_COMPUTED As String
        Get
            Return _LY_DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _LY_DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _VALUE_S_MAIN As String
    <Obsolete()> _
    Public Property VALUE_S_MAIN As String
        Get
            Return _VALUE_S_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_S_MAIN = value
        End Set
    End Property

    Private _VALUE_S_COMPUTED As String
    <Obsolete()> _
    Public Property VALUE_S_COMPUTED As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_S_COMPUTED = value
            ' Keeps the temp copy equal to a newly set computed value, so VALUE_S returns what was
            ' loaded until it is assigned again.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property
    ''' <summary>
    ''' The numeric VALUE is kept separately from the text VALUE_S; neither is derived from the
    ''' other here.
    ''' </summary>
    Public Property VALUE As Double? Implements RnD.Common.Interfaces.IPPSGCellEntity.VALUE
    Public Property COL_TP As String Implements RnD.Common.Interfaces.IPPSGCellEntity.COL_TP
    Private Property mWHAT As String
    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the new-history marker's description, it stays fixed. For example,
            ' setting the marker and then "X" leaves the marker in place.
            If mWHAT <> RnD.Common.Enums.What.HST_NEWHISTORY_MARKER.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ
#Region "IAuditable implementation"
    ''' <summary>
    ''' The constructor sets this to True, so a new cell takes part in history unless a caller turns
    ''' it off.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements RnD.Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "Navigation properties"

    ''' <summary>
    ''' Parent row navigation; the row's RndvRqIiPpsgCell collection holds the other side.
    ''' </summary>
    Public Overridable Property RndvRqIiPpsgRow As RndvRqIiPpsgRow
    Public Overridable Property RndvRqIiPpsgCellLang As ICollection(Of RndvRqIiPpsgCellLang)
#End Region
    Public Overrides Function ToString() As String
        ' Text conversion is delegated to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Uses the same history table as the cell, with row-specific details.
''' </summary>
<HistoryTable(GetType(RndvRqIcHs)), HistoryDetails(GetType(RndvRqIiPpsgRowHsDetails))> _
Public Class RndvRqIiPpsgRow
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IHasAuditableEntity
    Implements RnD.Common.History.IAuditable
    Implements RnD.Common.Interfaces.IEventRules
    Implements RnD.Common.Interfaces.IHasLanguageEntity, RnD.Common.Interfaces.IHasDescriptions
    Implements RnD.Common.Interfaces.IHasPpsgInfoFieldParent
    Implements RnD.Common.Interfaces.IPPSGEntity


#Region "Constructors"

    Public Sub New()
        EnableHistory = True
        ' Created empty so cells can be added to a new row straight away.
        RndvRqIiPpsgCell = New HashSet(Of RndvRqIiPpsgCell)()
    End Sub

#End Region

#Region "IHasLanguageEntity Interface"
    ''' <summary>
    ''' Private, yet it still implements the interface member. Its presence switches SHORT_DESC and
    ''' DESCRIPTION to their _COMPUTED columns.
    ''' </summary>
    Private Property AddLanguageInstanceDelegate As RnD.Common.Interfaces.AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate


    ''' <summary>
    ''' Rows keep no language collection, so attaching is a no-op and LanguageView always returns a
    ''' new empty list.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As RnD.Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    End Sub
    Friend ReadOnly Property LanguageView As ICollection(Of RnD.Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return New List(Of RnD.Common.Interfaces.ILanguageEntity)
        End Get
    End Property
#End Region
#Region "IHasDescriptionLanguageEntity Interface"
    <LocalizeProperty>
    Public Property SHORT_DESC() As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' The setter writes only SHORT_DESC_MAIN, so while a delegate is set a new value does
            ' not show through this getter.
            Return If(AddLanguageInstanceDelegate Is Nothing, SHORT_DESC_MAIN, SHORT_DESC_COMPUTED)
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            SHORT_DESC_MAIN = value
        End Set
    End Property
    <LocalizeProperty>
    Public Property DESCRIPTION() As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' Works like SHORT_DESC: reads from _COMPUTED while a delegate is set, and writes only
            ' DESCRIPTION_MAIN.
            Return If(AddLanguageInstanceDelegate Is Nothing, DESCRIPTION_MAIN, DESCRIPTION_COMPUTED)
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            DESCRIPTION_MAIN = value
        End Set
    End Property
#End Region
    <EntityKey(1)> _
    Public Property RQ As Decimal
    <EntityKey(2)> _
    Public Property IC As Decimal
    <EntityKey(3)> _
    Public Property ICNODE As Decimal
    <EntityKey(4)> _
    Public Property IINODE As Decimal

    ''' <summary>
    ''' PR and PR_VERSION are not key parts, unlike RQ through IINODE and PR_SEQ.
    ''' </summary>
    Public Property PR As Decimal

    Public Property PR_VERSION As Decimal

    <EntityKey(7)> _
    Public Property PR_SEQ As Decimal

    Private _SHORT_DESC_COMPUTED As String
    <Obsolete()> _
    Public Property SHORT_DESC_COMPUTED() As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _SHORT_DESC_MAIN As String
    <Obsolete()> _
    Public Property SHORT_DESC_MAIN() As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete()> _
    Public Property DESCRIPTION_COMPUTED() As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete> _
    Public Property DESCRIPTION_MAIN() As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property UNIT As String

    Public Property FORMAT As String

    Private _FREQ_TP_STR As String
    <Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property

#Region "FREQ_TP not mapped field from database"
    Public Property FREQ_TP As FrequencyType
        Get
            ' Converted on each read from the stored text by EdmFunctions.ConvertFrequencyType, so
            ' a round trip depends on that converter accepting the description written by the
            ' setter.
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            ' Stores the enum value's description text, not its number, in FREQ_TP_STR.
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Nullable, so a row may have no order number.
    ''' </summary>
    Public Property ORDER_NUMBER As Decimal?
    Private Property mWHAT As String
    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Applies the same rule as the cell: once the new-history marker is set, later writes
            ' are ignored.
            If mWHAT <> RnD.Common.Enums.What.HST_NEWHISTORY_MARKER.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ
#Region "IAuditable implementation"
    ''' <summary>
    ''' Set to True by the constructor.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements RnD.Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "Navigation properties"

    Public Overridable Property RndvRq As RndvRq
    ''' <summary>
    ''' Child cells share this row's RQ, IC, ICNODE, IINODE and PR_SEQ key values.
    ''' </summary>
    Public Overridable Property RndvRqIiPpsgCell As ICollection(Of RndvRqIiPpsgCell)
#End Region
    Public Overrides Function ToString() As String
        ' Text conversion is delegated to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
