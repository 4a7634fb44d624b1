' Entity for one cell whose key is made of eight decimal parts, SC through CELL. It carries the
' cell's layout, its numeric and string values, formula and validation settings, audit fields and
' related collections. DSP_TITLE and VALUE are localizable: while UpdateLanguageInstanceDelegate
' is set, writes go to that delegate and reads come from the computed fields; otherwise both use
' the main fields. Enum-typed flags such as CELL_TP and MANDATORY are stored as description
' strings in the *_STR properties and converted again on each read. ParentView and
' LocalizablePropertyNameMapping link this cell's language rows to the matching RndvMtCell, and
' WHAT keeps a deletion mark once it is set.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.MetaData

<RnD.Model.EF.Attributes.HistoryTable(GetType(RndvScMeHs))>
<RnD.Model.EF.Attributes.HistoryDetails(GetType(RndvScMeCellHsDetails))>
Public Class RndvScMeCell
    Inherits BaseEntity
    Implements Common.Interfaces.IHasValueF
    Implements Common.Interfaces.IEntityWithUnit
    Implements Common.Interfaces.IEntityWithComment, Common.Interfaces.IHasLocalizableValue, Common.Interfaces.IHasParentLanguageEntity, Common.Interfaces.IEventRules, Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IHasSpreadSheet(Of RndvSpreadSheetOp, RndvScMeCellSpreadSheet)

    ''' <summary>
    ''' Backing field for UpdateLanguageInstanceDelegate; while it is Nothing, DSP_TITLE and VALUE
    ''' read and write their main columns directly.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance
    Private _DSP_TITLE_COMPUTED As String
    Private _DSP_TITLE_MAIN As String
    Private _VALUE_S_COMPUTED As String
    Private _VALUE_S_MAIN As String
    Private _CELL_TP_STR As String
    Private _IS_PROTECTED_STR As String
    Private _MANDATORY_STR As String
    Private _HIDDEN_STR As String
    Private _COMMENT_REQUIRED_STR As String
    ''' <summary>
    ''' Backing field for SpreadSheet; the constructor gives it an empty HashSet, so callers can add
    ''' to it without a null check.
    ''' </summary>
    Private _RndvScMeCellSpreadSheet As ICollection(Of RndvScMeCellSpreadSheet)

#Region "Properties"
    ''' <summary>
    ''' The constructor assigns Overridable navigation collections, which this attribute silences
    ''' the analysis warning for; each collection starts empty, so Add calls such as the one in
    ''' AttachLanguageEntity never meet Nothing.
    ''' </summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")> _
    Public Sub New()
        ' Copies VALUE_S_COMPUTED into the private store that VALUE reads; later assignments keep
        ' the two aligned through VALUE_S_COMPUTED's setter.
        VALUE_S_COMPUTED_TEMP = VALUE_S_COMPUTED
        ' New instances are marked for history tracking by default.
        EnableHistory = True

        Me.RndvScMeCellLang = New HashSet(Of RndvScMeCellLang)
        Me.RndvRScMeCell = New HashSet(Of RndvRScMeCell)
        Me.SpreadSheet = New HashSet(Of RndvScMeCellSpreadSheet)
        Me.RndvScMeCellDc = New HashSet(Of RndvScMeCellDc)
    End Sub
    Public Property WHY As String Implements Common.Interfaces.IEntityWithComment.WHY
    <Attributes.IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only titles are normalised to Nothing, so "" and "  " are both
            ' stored as no title.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the cache lists zero or several localizable properties named
                ' DSP_TITLE for RndvScMeCell, so that metadata must exist before a delegate is
                ' attached.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScMeCell").Single(Function(x) x.Name = NameOf(DSP_TITLE)), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If
            ' The computed field is written in both branches, so a read right after a write
            ' returns the new value once a delegate is attached; for example, setting "Mass" reads
            ' back "Mass" without a reload.
            DSP_TITLE_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Holds what VALUE returns while a delegate is attached; it is kept apart from
    ''' VALUE_S_COMPUTED, whose setter is protected.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String
    ' The VALUE_S column under its own name; VALUE reads and writes it.
    Public Property VALUE_S As String
        Get
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
    <Attributes.IgnoreTrack>
    Public Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_S_COMPUTED_TEMP
            Else
                Return VALUE_S_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The lookup uses the name VALUE_S, not VALUE; as with DSP_TITLE, Single needs
                ' exactly one match or it throws.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScMeCell").Single(Function(x) x.Name = "VALUE_S"), value, Me)
            Else
                VALUE_S_MAIN = value
            End If
            ' Updated in both branches for the same reason as DSP_TITLE_COMPUTED above.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Private interface implementations such as this one only forward to a public column, here
    ''' FORMAT.
    ''' </summary>
    Private ReadOnly Property EntityFormat As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            Return FORMAT
        End Get
    End Property

    <Attributes.IgnoreSerialization> _
    Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As Common.Interfaces.AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property
    ''' <summary>
    ''' Builds a new list on each call, so adding to or removing from the result leaves
    ''' RndvScMeCellLang unchanged; use AttachLanguageEntity to add a row.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasParentLanguageEntity.LanguageView
        Get
            Return RndvScMeCellLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored; any other argument must be a RndvScMeCellLang, or the CType cast throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvScMeCellLang.Add(CType(aLangEntity, RndvScMeCellLang))
        End If
    End Sub

    Public ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements Common.Interfaces.IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Pairs the DSP_TITLE and VALUE_S properties of RndvScMeCellLang with the same-named
            ' properties of RndvMtCellLang, keyed by the runtime type name; the dictionary
            ' argument is built on every call, even when an entry already exists.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
                {GetType(RndvScMeCellLang).GetProperty("DSP_TITLE"), GetType(RndvMtCellLang).GetProperty("DSP_TITLE")},
                {GetType(RndvScMeCellLang).GetProperty("VALUE_S"), GetType(RndvMtCellLang).GetProperty("VALUE_S")}
             })
        End Get
    End Property
    Public ReadOnly Property ParentView As Common.Interfaces.IHasLanguageEntity Implements Common.Interfaces.IHasParentLanguageEntity.ParentView
        Get
            ' Walks RndvScMe.RndvMt.RndvMtCell and returns the cell whose CELL equals this one's;
            ' the result is Nothing when any link is missing or no cell matches, and
            ' SingleOrDefault throws when two cells share the number.
            If RndvScMe IsNot Nothing AndAlso RndvScMe.RndvMt IsNot Nothing AndAlso
             RndvScMe.RndvMt.RndvMtCell IsNot Nothing Then Return RndvScMe.RndvMt.RndvMtCell.SingleOrDefault(Function(x) x.CELL = CELL)
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property EntityUnit As String Implements Common.Interfaces.IEntityWithUnit.Unit
        Get
            Return UNIT
        End Get
    End Property
    ''' <summary>
    ''' Exposes VALUE_F to the interface under a private name, reading and writing the same column.
    ''' </summary>
    Private Property IHasValueF_VALUE_F As Double? Implements Common.Interfaces.IHasValueF.VALUE_F
        Get
            Return VALUE_F
        End Get
        Set(value As Double?)
            VALUE_F = value
        End Set
    End Property
#End Region

#Region "Primitive Properties"

    ''' <summary>
    ''' Key parts are numbered 1 to 7 and 9; REANALYSIS below carries no EntityKey, so order 8 is
    ''' unused.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property SC As Decimal

    <Attributes.EntityKey(2)>
    Public Property PG As Decimal

    <Attributes.EntityKey(3)>
    Public Property PGNODE As Decimal

    <Attributes.EntityKey(4)>
    Public Property PA As Decimal

    <Attributes.EntityKey(5)>
    Public Property PANODE As Decimal

    <Attributes.EntityKey(6)>
    Public Property [ME] As Decimal

    <Attributes.EntityKey(7)>
    Public Property MENODE As Decimal

    Public Property REANALYSIS As Decimal

    <Attributes.EntityKey(9)>
    Public Property CELL As Decimal

    Public Property CELLNODE As Decimal?

    ''' <summary>
    ''' Columns marked Obsolete with protected setters can be read from outside, but they change
    ''' only through DSP_TITLE or VALUE, or from derived types.
    ''' </summary>
    <Obsolete>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property
    <Obsolete>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Public Property VALUE_F As Double?

    ''' <summary>
    ''' Its setter also refreshes VALUE_S_COMPUTED_TEMP, so a computed value assigned after
    ''' construction is what VALUE returns while a delegate is attached.
    ''' </summary>
    <Obsolete>
    Public Property VALUE_S_COMPUTED As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_S_COMPUTED = value
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    <Obsolete>
    Public Property VALUE_S_MAIN As String
        Get
            Return _VALUE_S_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_S_MAIN = value
        End Set
    End Property

    Public Property VALUE_R As Double?

    Public Property POS_X As Decimal

    Public Property POS_Y As Decimal

    Public Property ALIGN As String

    Public Property WINSIZE_X As Decimal

    Public Property WINSIZE_Y As Decimal

    Public Property UNIT As String

    Public Property FORMAT As String

    Public Property EQ As Decimal?

    Public Property EQ_VERSION As Decimal?

    Public Property CALC_TP As String

    Public Property CALC_FORMULA As String

    Public Property VALID_CF As String

    Public Property MAX_X As Decimal

    Public Property MAX_Y As Decimal

    Public Property MULTI_SELECT As String

    Public Property RADIO_BUTTON_GROUP As String

    Public Property LY As Decimal?

    Public Property CELL_SHORT_DESC As String

    '''<summary>
    ''' This property was added in place if EDMX designer bug, it can be removed when designer bug is fixed
    '''</summary>
    <Obsolete>
    Public Property CELL_TP_STR As String
        Get
            Return _CELL_TP_STR
        End Get
        Protected Set(value As String)
            _CELL_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Each read converts CELL_TP_STR through ConvertCellType, and each write stores the enum's
    ''' description text, so the string column is the only storage.
    ''' </summary>
    Public Property CELL_TP As CellType
        Get
            Return Enums.EdmFunctions.ConvertCellType(CELL_TP_STR)
        End Get
        Set(value As CellType)
            CELL_TP_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as CELL_TP, using ConvertThreeState over IS_PROTECTED_STR; MANDATORY and HIDDEN
    ''' below work the same way.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete>
    Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(value As String)
            _MANDATORY_STR = value
        End Set
    End Property

    Public Property MANDATORY As ThreeState
        Get
            Return Enums.EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(value As ThreeState)
            MANDATORY_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property

    Public Property HIDDEN As ThreeState
        Get
            Return Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    Public Property COL_GROUP As String

    Public Property POSTACTION_CF As String

    <Obsolete>
    Public Property COMMENT_REQUIRED_STR As String
        Get
            Return _COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _COMMENT_REQUIRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern again, with ConvertNullableBool and COMMENT_REQUIRED_STR as storage.
    ''' </summary>
    Public Property COMMENT_REQUIRED As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
        End Get
        Set(value As NullableBool)
            COMMENT_REQUIRED_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.D, later assignments are ignored, so that
            ' mark cannot be overwritten; while mWHAT is Nothing, VB's string <> treats it as
            ' empty, so the first assignment goes through.
            If Me.mWHAT <> Common.Enums.What.D.GetDescription Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
#End Region
    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the entity itself, so audit code reads WHAT, TR_SEQ and EV_SEQ straight from this
    ''' object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#Region "Navigation Properties"

    Public Overridable Property RndvScMe As RndvScMe

    Public Overridable Property RndvScMeCellOutput As RndvScMeCellOutput
    Public Overridable Property RndvScMeCellInput As RndvScMeCellInput

    Public Overridable Property RndvScMeCellLang As ICollection(Of RndvScMeCellLang)

    Public Overridable Property RndvRScMeCell As ICollection(Of RndvRScMeCell)

    ''' <summary>
    ''' Backed by an explicit field so the same collection also serves the IHasSpreadSheet
    ''' interface.
    ''' </summary>
    Public Overridable Property SpreadSheet As ICollection(Of RndvScMeCellSpreadSheet) Implements Common.Interfaces.IHasSpreadSheet(Of RndvSpreadSheetOp, RndvScMeCellSpreadSheet).SpreadSheet
        Get
            Return _RndvScMeCellSpreadSheet
        End Get
        Set(value As ICollection(Of RndvScMeCellSpreadSheet))
            _RndvScMeCellSpreadSheet = value
        End Set
    End Property

    Public Overridable Property RndvScMeCellDc As ICollection(Of RndvScMeCellDc)

#End Region

#Region "Misc"
    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction rather than from any field set
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class
