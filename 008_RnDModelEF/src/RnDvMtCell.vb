' Defines an Entity Framework entity for one cell of an RndvMt record, keyed by MT, VERSION and
' CELL, holding layout, input, save and calculation settings plus a title and a value. Enum-typed
' settings are stored as text in protected-set backing properties, converted through EdmFunctions
' on every read, and written back as the enum's GetDescription text. DSP_TITLE switches between a
' main and a computed column depending on whether UpdateLanguageInstanceDelegate is set, and in
' delegate mode it routes writes through that delegate to the language rows in RndvMtCellLang.
' Audit fields satisfy IAuditable, with the entity acting as its own auditable entity, and the
' class attributes bind it to its history table and history detail types.
Imports RnD.Common
Imports RnD.Common.Diagnostics
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common.Model
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums


''' <summary>
''' HistoryTable and HistoryDetails tie this entity's history to RndvMtHs and RndvMtCellHsDetails.
''' </summary>
<HistoryTable(GetType(RndvMtHs))>
<HistoryDetails(GetType(RndvMtCellHsDetails))>
Public Class RndvMtCell
    Inherits BaseEntity
    Implements IHasLocalizableValue, IEntity, IAuditable, IHasAuditableEntity, IHasSequence, IHasSqlEntity(Of RndvMtCellSql), IHasSpreadSheet(Of RndvSpreadSheetCo, RndvMtCellSpreadSheet)

    ''' <summary>
    ''' Initialized from VALUE_S_COMPUTED when the object is built, then overwritten by that
    ''' property's setter on each assignment, so it mirrors the latest computed value.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String = VALUE_S_COMPUTED

    ''' <summary>
    '''     Non persistent field used by LanguageCallBack
    ''' </summary>
    <IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            ' Reads the computed column while a language delegate is attached and the main column
            ' otherwise, so the same instance can serve a localized or a base title.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return DSP_TITLE_MAIN
            End If
        End Get

        Set(value As String)
            ' Blank or whitespace-only titles are normalized, so "  " is stored as Nothing, never
            ' as spaces.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Looks up the DSP_TITLE metadata registered for RndvMtCell; Single throws if the
                ' cache holds no entry, or more than one, under that name. DSP_TITLE_MAIN is left
                ' untouched on this path, so the delegate decides where the text is stored.
                UpdateLanguageInstanceDelegate.Invoke(
                    LanguageMetadataCache _
                        .LocalizableProperties("RndvMtCell") _
                        .Single(Function(x) x.Name = "DSP_TITLE"),
                    value,
                    Me)
            Else
                DSP_TITLE_MAIN = value
            End If

            ' Runs on both paths, so the getter in delegate mode returns the value just set;
            ' without a delegate, MAIN and COMPUTED end up equal.
            DSP_TITLE_COMPUTED = value
        End Set
    End Property

    ' The VALUE_S column under its own name; VALUE reads and writes it.
    Public Property VALUE_S As String
        Get
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike DSP_TITLE, VALUE ignores UpdateLanguageInstanceDelegate and always works on
    ''' VALUE_S_MAIN; VALUE_S_COMPUTED is not written here.
    ''' </summary>
    <IgnoreTrack>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            Return VALUE_S_MAIN
        End Get

        Set(value As String)
            ' Same normalization as DSP_TITLE: an empty or whitespace string becomes Nothing, so
            ' VALUE_S_MAIN never holds blank text set through here.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            VALUE_S_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Private, so FORMAT is exposed under the name Format only when the object is used through
    ''' IEntityWithFormat.
    ''' </summary>
    Private ReadOnly Property IEntityWithFormat_Format As String Implements IEntityWithFormat.Format
        Get
            Return FORMAT
        End Get
    End Property

    ''' <summary>
    '''     Not persistent EntityFramework Property
    ''' </summary>
    <IgnoreSerialization> _
    Public Property UpdateLanguageInstanceDelegate As AddLanguageInstance _
        Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Builds a new list on each call; adding to or removing from the returned list does not change
    ''' RndvMtCellLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) _
        Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvMtCellLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) _
        Implements IHasLanguageEntity.AttachLanguageEntity

        ' A Nothing argument is dropped silently instead of being added. With the default HashSet,
        ' attaching the same instance twice keeps a single entry.
        If aLangEntity Is Nothing Then Return
        RndvMtCellLang.Add(aLangEntity)
    End Sub

    ' ----------

    <EntityKey(1)>
    Public Property MT As Decimal

    ''' <summary>
    ''' Together with MT and CELL this forms the composite key, ordered by the EntityKey numbers 1
    ''' to 3; renumbering changes the key order.
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property CELL As Decimal

    Public Property SEQ As Decimal

    Private _DSP_TITLE_COMPUTED As String

    ''' <summary>
    ''' Obsolete with a protected setter, so outside code can read it but only this class and
    ''' subclasses assign it; DSP_TITLE is the public way in.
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

    Private _DSP_TITLE_MAIN As String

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

    Private _VALUE_S_COMPUTED As String

    <Obsolete>
    Public Property VALUE_S_COMPUTED As String
        Protected Set(value As String)
            _VALUE_S_COMPUTED = value
            ' Keeps VALUE_S_COMPUTED_TEMP in step with the backing field on every assignment.
            VALUE_S_COMPUTED_TEMP = value
        End Set
        Get
            Return _VALUE_S_COMPUTED
        End Get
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

    Public Property POS_X As Decimal

    Public Property POS_Y As Decimal

    Public Property ALIGN As String

    Public Property WINSIZE_X As Decimal

    Public Property WINSIZE_Y As Decimal

    Public Property INPUT_SOURCE As String

    Public Property INPUT_SOURCE_VERSION As Decimal?

    Public Property INPUT_PP As Decimal?

    Public Property INPUT_PP_VERSION As Decimal?

    Public Property INPUT_PR As Decimal?

    Public Property INPUT_PR_VERSION As Decimal?

    Public Property INPUT_MT As Decimal?

    Public Property INPUT_MT_VERSION As Decimal?

    Public Property DEF_AU_LEVEL As String

    Public Property SAVE_PP As Decimal?

    Public Property SAVE_PP_VERSION As Decimal?

    Public Property SAVE_PR As Decimal?

    Public Property SAVE_PR_VERSION As Decimal?

    Public Property SAVE_MT As Decimal?

    Public Property SAVE_MT_VERSION As Decimal?

    Public Property SAVE_ID_VERSION As Decimal?

    Public Property SAVE_MT_COLUMN As Decimal?

    Public Property SAVE_PR_COLUMN As Decimal?

    Public Property SAVE_RESULT_COLUMN As Decimal?

    Public Property SAVE_UNIT_COLUMN As Decimal?

    Public Property SAVE_COLUMN_HASHEADER As String

    Public Property CP As Decimal?

    Public Property DILUTION As Decimal?

    Public Property UNIT As String

    Public Property FORMAT As String

    Public Property CALC_TP As String

    Public Property CALC_FORMULA As String

    Public Property VALID_CF As String

    Public Property MAX_X As Decimal

    Public Property MAX_Y As Decimal

    Public Property MULTI_SELECT As String

    Public Property CREATE_NEW As String

    Public Property CELL_SHORT_DESC As String

    Private _CELL_TP_STR As String

    ''' <summary>
    ''' Raw stored text behind CELL_TP. This and the other obsolete *_STR properties below are
    ''' protected-set, so callers change them only through the typed wrapper that follows each one.
    ''' </summary>
    <Obsolete>
    Public Property CELL_TP_STR As String
        Get
            Return _CELL_TP_STR
        End Get
        Protected Set(value As String)
            _CELL_TP_STR = value
        End Set
    End Property

    Public Property CELL_TP As CellType
        Get
            ' Parsed again on every read, with no cached enum, so a new CELL_TP_STR shows up at
            ' once.
            Return EdmFunctions.ConvertCellType(CELL_TP_STR)
        End Get
        Set
            ' Stores the text GetDescription returns for the enum rather than its numeric value;
            ' reading it back relies on ConvertCellType accepting that same text.
            CELL_TP_STR = value.GetDescription()
        End Set
    End Property

    Private _IS_PROTECTED_STR As String

    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    Public Property IS_PROTECTED As ThreeState
        Get
            ' IS_PROTECTED, MANDATORY and HIDDEN all parse through ConvertThreeState and write
            ' through GetDescription, so one stored text format serves all three.
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set
            IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    Private _MANDATORY_STR As String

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
            Return EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set
            MANDATORY_STR = value.GetDescription()
        End Set
    End Property

    Private _HIDDEN_STR As String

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
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set
            HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    Private _INPUT_TP_STR As String

    <Obsolete>
    Public Property INPUT_TP_STR As String
        Get
            Return _INPUT_TP_STR
        End Get
        Protected Set(value As String)
            _INPUT_TP_STR = value
        End Set
    End Property

    Public Property INPUT_TP As InputType
        Get
            ' Same stored-text round trip as CELL_TP, with ConvertInputType doing the parsing.
            Return EdmFunctions.ConvertInputType(INPUT_TP_STR)
        End Get
        Set
            INPUT_TP_STR = value.GetDescription()
        End Set
    End Property

    Private _DEF_VAL_TP_STR As String

    <Obsolete>
    Public Property DEF_VAL_TP_STR As String
        Get
            Return _DEF_VAL_TP_STR
        End Get
        Protected Set(value As String)
            _DEF_VAL_TP_STR = value
        End Set
    End Property

    Public Property DEF_VAL_TP As DefaultValueType
        Get
            ' DEF_VAL_TP follows the same pattern through ConvertDefaultValueType.
            Return EdmFunctions.ConvertDefaultValueType(DEF_VAL_TP_STR)
        End Get
        Set
            DEF_VAL_TP_STR = value.GetDescription()
        End Set
    End Property

    Private _SAVE_TP_STR As String

    <Obsolete>
    Public Property SAVE_TP_STR As String
        Get
            Return _SAVE_TP_STR
        End Get
        Protected Set(value As String)
            _SAVE_TP_STR = value
        End Set
    End Property

    Public Property SAVE_TP As SaveType
        Get
            ' SAVE_TP follows the same pattern through ConvertSaveType; SAVE_ID after it is plain
            ' text with no conversion.
            Return EdmFunctions.ConvertSaveType(SAVE_TP_STR)
        End Get
        Set
            SAVE_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property SAVE_ID As String

    Private _LOOK_UP_PTR_MTCELL_STR As String

    <Obsolete>
    Public Property LOOK_UP_PTR_MTCELL_STR As String
        Get
            Return _LOOK_UP_PTR_MTCELL_STR
        End Get
        Protected Set(value As String)
            _LOOK_UP_PTR_MTCELL_STR = value
        End Set
    End Property

    Public Property LOOK_UP_PTR_MTCELL As LookUpPtrMTCELL
        Get
            ' LOOK_UP_PTR_MTCELL follows the same pattern through ConvertLookUpPtrMTCELL.
            Return EdmFunctions.ConvertLookUpPtrMTCELL(LOOK_UP_PTR_MTCELL_STR)
        End Get
        Set
            LOOK_UP_PTR_MTCELL_STR = value.GetDescription()
        End Set
    End Property

    Public Property COL_GROUP As String

    Public Property RADIO_BUTTON_GROUP As String

    Public Property LY As Decimal?

    Public Property POSTACTION_CF As String

    Private _COMMENT_REQUIRED_STR As String

    <Obsolete>
    Public Property COMMENT_REQUIRED_STR As String
        Get
            Return _COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _COMMENT_REQUIRED_STR = value
        End Set
    End Property

    Public Property COMMENT_REQUIRED As NullableBool
        Get
            ' A NullableBool is stored as its description text and parsed back through
            ' ConvertNullableBool, like the enum settings above.
            Return EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
        End Get
        Set
            COMMENT_REQUIRED_STR = value.GetDescription()
        End Set
    End Property


    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of the What value 369, it is locked and later
            ' assignments are ignored. For example, after WHAT is set to that description, setting
            ' it to any other text leaves it unchanged.
            If mWHAT <> CType(369, What).GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Defaults to True for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own auditable entity, so the audit fields reached through
            ' IHasAuditableEntity are WHAT, WHAT_DESCRIPTION, TR_SEQ and EV_SEQ on this object.
            Return Me
        End Get
    End Property

    ' ----------

    Public Overridable Property SqlNavigationProperty As RndvMtCellSql Implements IHasSqlEntity(Of RndvMtCellSql).SqlNavigationProperty

    ''' <summary>
    ''' Overridable navigation properties let Entity Framework proxies override them for lazy
    ''' loading. The HashSet initializer gives a new, unloaded entity an empty collection rather
    ''' than Nothing.
    ''' </summary>
    Public Overridable Property RndvMtCellLang As ICollection(Of RndvMtCellLang) = New HashSet(Of RndvMtCellLang)

    Public Overridable Property RndvMt As RndvMt

    ''' <summary>
    '''     In questo caso SpreadSheet di Cell contiene la sola riga della cella, non l'intero SpreadSheet.
    ''' </summary>
    Public Overridable Property SpreadSheet As _
        ICollection(Of RndvMtCellSpreadSheet) _
            = New HashSet(Of RndvMtCellSpreadSheet) _
            Implements IHasSpreadSheet(Of RndvSpreadSheetCo, RndvMtCellSpreadSheet).SpreadSheet

    ''' <summary>
    ''' Same initializer pattern as RndvMtCellLang, so code can add to it without a null check on a
    ''' fresh instance.
    ''' </summary>
    Public Overridable Property RndvMtCellDc As ICollection(Of RndvMtCellDc) = New HashSet(Of RndvMtCellDc)

    ''' to string
    Public Overrides Function ToString() As String
        ' The text form comes entirely from RnDConnection.GetStringFunction applied to this
        ' instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
