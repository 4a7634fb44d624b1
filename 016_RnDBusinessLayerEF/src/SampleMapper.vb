' Builds fresh copies of entity rows so that an existing record and its dependent rows can be
' duplicated under a new SC value. Each Shared function takes one source entity and the new
' identifier and creates a new instance of the same type. It writes iNewID into SC and then
' assigns the remaining listed columns one by one from the source. Several functions also set WHAT
' to the description of a fixed What member instead of copying it, and CloneSc alone takes a
' description, which goes into SC_VALUE. The class holds no state, the functions never call each
' other, and nothing here saves or attaches the copies, so the caller chooses the order of calls
' and persists the results.
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Common

Public Class SampleMapper

    ''' <summary>
    ''' Produces the head record copy. SC and SC_VALUE come from the arguments, WHAT comes from a
    ''' fixed What member, and every other listed column comes from iCopyFromEntity. For example, a
    ''' source with SC 1001 and SC_VALUE "A-1", called with iNewID 2002 and iNewDesc "A-2", yields
    ''' SC 2002 and SC_VALUE "A-2", with the source's ST, dates, LC and other values. Neither
    ''' argument is checked: zero, negative or already-used identifiers and a Nothing description
    ''' are written as given.
    ''' </summary>
    Public Shared Function CloneSc(iCopyFromEntity As SampleSequenceRecord, iNewID As Decimal, iNewDesc As String) As SampleSequenceRecord
        Dim mNewEntity As New SampleSequenceRecord
        ' The two argument-driven assignments come first and touch only the new instance. If
        ' iCopyFromEntity is Nothing, the first read of it below throws, so the half-filled
        ' instance never reaches the caller.
        mNewEntity.SC = iNewID
        mNewEntity.SC_VALUE = iNewDesc
        mNewEntity.ST = iCopyFromEntity.ST
        mNewEntity.ST_SHORT_DESC = iCopyFromEntity.ST_SHORT_DESC
        mNewEntity.ST_VERSION = iCopyFromEntity.ST_VERSION
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        mNewEntity.SHELF_LIFE_VAL = iCopyFromEntity.SHELF_LIFE_VAL
        mNewEntity.SHELF_LIFE_UNIT = iCopyFromEntity.SHELF_LIFE_UNIT
        ' SAMPLING_DATE, CREATION_DATE and CREATED_BY are carried over from the source. The copy
        ' therefore reports the source's values here, not the time or user of the cloning.
        mNewEntity.SAMPLING_DATE = iCopyFromEntity.SAMPLING_DATE
        mNewEntity.CREATION_DATE = iCopyFromEntity.CREATION_DATE
        mNewEntity.CREATED_BY = iCopyFromEntity.CREATED_BY
        ' EXEC_START_DATE and EXEC_END_DATE are copied as they are, so a clone of a source that
        ' has these set starts with the same dates.
        mNewEntity.EXEC_START_DATE = iCopyFromEntity.EXEC_START_DATE
        mNewEntity.EXEC_END_DATE = iCopyFromEntity.EXEC_END_DATE
        mNewEntity.PRIORITY = iCopyFromEntity.PRIORITY
        mNewEntity.LABEL_FORMAT = iCopyFromEntity.LABEL_FORMAT
        mNewEntity.DESCR_DOC = iCopyFromEntity.DESCR_DOC
        mNewEntity.DESCR_DOC_VERSION = iCopyFromEntity.DESCR_DOC_VERSION
        ' SD, the five DATE columns and the ALLOW_ flags keep the source values, and no column
        ' other than SC, SC_VALUE and WHAT is derived from the arguments.
        mNewEntity.SD = iCopyFromEntity.SD
        mNewEntity.DATE1 = iCopyFromEntity.DATE1
        mNewEntity.DATE2 = iCopyFromEntity.DATE2
        mNewEntity.DATE3 = iCopyFromEntity.DATE3
        mNewEntity.DATE4 = iCopyFromEntity.DATE4
        mNewEntity.DATE5 = iCopyFromEntity.DATE5
        mNewEntity.ALLOW_ANY_PP = iCopyFromEntity.ALLOW_ANY_PP
        mNewEntity.LAST_COMMENT = iCopyFromEntity.LAST_COMMENT
        mNewEntity.SC_CLASS = iCopyFromEntity.SC_CLASS
        mNewEntity.LOG_HS = iCopyFromEntity.LOG_HS
        mNewEntity.ALLOW_MODIFY = iCopyFromEntity.ALLOW_MODIFY
        mNewEntity.ACTIVE = iCopyFromEntity.ACTIVE
        ' LC, LC_VERSION and SS are copied too, so the clone starts with the source's current
        ' values in these columns rather than any value a new instance would start with.
        mNewEntity.LC = iCopyFromEntity.LC
        mNewEntity.LC_VERSION = iCopyFromEntity.LC_VERSION
        mNewEntity.SS = iCopyFromEntity.SS
        mNewEntity.CONTEXT = iCopyFromEntity.CONTEXT
        mNewEntity.IS_INTERVENTION = iCopyFromEntity.IS_INTERVENTION
        mNewEntity.ALLOW_ANY_IP = iCopyFromEntity.ALLOW_ANY_IP
        mNewEntity.AR = iCopyFromEntity.AR
        ' WHAT is not copied. It takes the description of What.i18n557, a member used by no other
        ' function in this class, so the clone's WHAT differs from whatever the source held.
        mNewEntity.WHAT = What.i18n557.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies an Ac row of the head record. SC takes iNewID while UP, US and AR keep the source
    ''' values, and WHAT is not touched. For example, a source with SC 1001 cloned with iNewID 2002
    ''' comes back with SC 2002 and the same UP, US and AR. The other Ac clones below follow this
    ''' pattern with extra placement columns.
    ''' </summary>
    Public Shared Function CloneScAc(iCopyFromEntity As RndvScAc, iNewID As Decimal) As RndvScAc
        Dim mNewEntity As New RndvScAc
        mNewEntity.SC = iNewID
        mNewEntity.UP = iCopyFromEntity.UP
        mNewEntity.US = iCopyFromEntity.US
        mNewEntity.AR = iCopyFromEntity.AR
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies one Au row under iNewID, keeping AU, AU_VERSION, AUSEQ and VALUE, and sets WHAT from
    ''' What.i18n553, the member the Me, Pa and Pg Au clones also use. AUSEQ is copied, not
    ''' renumbered, so source rows with AUSEQ 1 and 2 become clones with AUSEQ 1 and 2 under the new
    ''' SC.
    ''' </summary>
    Public Shared Function CloneScAu(iCopyFromEntity As RndvScAu, iNewID As Decimal) As RndvScAu
        Dim mNewEntity As New RndvScAu
        mNewEntity.SC = iNewID
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AU_VERSION = iCopyFromEntity.AU_VERSION
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        mNewEntity.WHAT = What.i18n553.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies a language row that carries the same AU and AUSEQ columns as the Au row. A Lang clone
    ''' and an Au clone made from matching source rows with the same iNewID therefore still agree on
    ''' SC, AU and AUSEQ. No AU_VERSION or WHAT is set here, and each LANG_ID needs its own call.
    ''' </summary>
    Public Shared Function CloneScAuLang(iCopyFromEntity As RndvScAuLang, iNewID As Decimal) As RndvScAuLang
        Dim mNewEntity As New RndvScAuLang
        mNewEntity.SC = iNewID
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies an Ic row, keeping IC, ICNODE and the display, lifecycle and status columns, and sets
    ''' WHAT from What.i18n561. ICNODE is copied rather than renumbered, so Ii, Ac, Au and Lang rows
    ''' carrying the same IC and ICNODE still line up with this clone when all are cloned with the
    ''' same iNewID.
    ''' </summary>
    Public Shared Function CloneScIc(iCopyFromEntity As RndvScIc, iNewID As Decimal) As RndvScIc
        Dim mNewEntity As New RndvScIc
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.IC_SHORT_DESC = iCopyFromEntity.IC_SHORT_DESC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.IP_VERSION = iCopyFromEntity.IP_VERSION
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        mNewEntity.WINSIZE_X = iCopyFromEntity.WINSIZE_X
        mNewEntity.WINSIZE_Y = iCopyFromEntity.WINSIZE_Y
        mNewEntity.IS_PROTECTED = iCopyFromEntity.IS_PROTECTED
        mNewEntity.HIDDEN = iCopyFromEntity.HIDDEN
        mNewEntity.MANUALLY_ADDED = iCopyFromEntity.MANUALLY_ADDED
        ' NEXT_II is carried over unchanged. The Ii clones also keep their IINODE values, so
        ' whatever relation held between NEXT_II and those values in the source also holds in the
        ' copy, provided those rows are cloned as well.
        mNewEntity.NEXT_II = iCopyFromEntity.NEXT_II
        mNewEntity.LAST_COMMENT = iCopyFromEntity.LAST_COMMENT
        mNewEntity.IC_CLASS = iCopyFromEntity.IC_CLASS
        mNewEntity.LOG_HS = iCopyFromEntity.LOG_HS
        mNewEntity.ALLOW_MODIFY = iCopyFromEntity.ALLOW_MODIFY
        mNewEntity.ACTIVE = iCopyFromEntity.ACTIVE
        mNewEntity.LC = iCopyFromEntity.LC
        mNewEntity.LC_VERSION = iCopyFromEntity.LC_VERSION
        mNewEntity.SS = iCopyFromEntity.SS
        ' UNIQUE_ID is copied verbatim, so the source and the clone hold the same value in this
        ' column.
        mNewEntity.UNIQUE_ID = iCopyFromEntity.UNIQUE_ID
        mNewEntity.IMG_LINK = iCopyFromEntity.IMG_LINK
        mNewEntity.DSP_TITLE = iCopyFromEntity.DSP_TITLE
        mNewEntity.FREQ_TP = iCopyFromEntity.FREQ_TP
        mNewEntity.AR = iCopyFromEntity.AR
        ' WHAT uses What.i18n561 here, a member no other function in this class uses.
        mNewEntity.WHAT = What.i18n561.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Ac row at the Ic level. SC takes iNewID, and IC, ICNODE, UP, US and AR are copied, so the
    ''' row keeps the same IC and ICNODE values under the new SC.
    ''' </summary>
    Public Shared Function CloneScIcAc(iCopyFromEntity As RndvScIcAc, iNewID As Decimal) As RndvScIcAc
        Dim mNewEntity As New RndvScIcAc
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.UP = iCopyFromEntity.UP
        mNewEntity.US = iCopyFromEntity.US
        mNewEntity.AR = iCopyFromEntity.AR
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Au row at the Ic level. Besides IC and ICNODE it keeps AU, AU_VERSION, AUSEQ and VALUE. Its
    ''' WHAT comes from What.i18n218 rather than the i18n553 member the other Au clones use, so WHAT
    ''' for these rows differs from theirs.
    ''' </summary>
    Public Shared Function CloneScIcAu(iCopyFromEntity As RndvScIcAu, iNewID As Decimal) As RndvScIcAu
        Dim mNewEntity As New RndvScIcAu
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AU_VERSION = iCopyFromEntity.AU_VERSION
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        mNewEntity.WHAT = What.i18n218.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Language row for an Ic-level Au entry. It carries IC, ICNODE, AU, AUSEQ and LANG_ID, so it
    ''' matches the Au clone made from the corresponding source row with the same iNewID. One
    ''' LANG_ID is copied per call.
    ''' </summary>
    Public Shared Function CloneScIcAuLang(iCopyFromEntity As RndvScIcAuLang, iNewID As Decimal) As RndvScIcAuLang
        Dim mNewEntity As New RndvScIcAuLang
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies the per-language IC_SHORT_DESC, DESCRIPTION and DSP_TITLE of an Ic row for one
    ''' LANG_ID. Unlike CloneScIc, it sets no WHAT and none of the status columns.
    ''' </summary>
    Public Shared Function CloneScIcLang(iCopyFromEntity As RndvScIcLang, iNewID As Decimal) As RndvScIcLang
        Dim mNewEntity As New RndvScIcLang
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.IC_SHORT_DESC = iCopyFromEntity.IC_SHORT_DESC
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        mNewEntity.DSP_TITLE = iCopyFromEntity.DSP_TITLE
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies an Ii row under iNewID. It keeps the IC/ICNODE and II/IINODE columns, IE_VERSION,
    ''' layout and display settings, flags, CALC_FORMULA, IDENTIFIER and RADIO_BUTTON_GROUP, and
    ''' sets WHAT from What.i18n563. CALC_FORMULA is copied as stored and is not rewritten for the
    ''' new SC.
    ''' </summary>
    Public Shared Function CloneScIi(iCopyFromEntity As RndvScIi, iNewID As Decimal) As RndvScIi
        Dim mNewEntity As New RndvScIi
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.II = iCopyFromEntity.II
        mNewEntity.II_SHORT_DESC = iCopyFromEntity.II_SHORT_DESC
        mNewEntity.IINODE = iCopyFromEntity.IINODE
        mNewEntity.IE_VERSION = iCopyFromEntity.IE_VERSION
        ' Both IIVALUE and IIVALUEF are carried over. Dropping either line would leave that column
        ' at the new instance's default in every cloned Ii row.
        mNewEntity.IIVALUE = iCopyFromEntity.IIVALUE
        mNewEntity.POS_X = iCopyFromEntity.POS_X
        mNewEntity.POS_Y = iCopyFromEntity.POS_Y
        mNewEntity.IS_PROTECTED = iCopyFromEntity.IS_PROTECTED
        mNewEntity.MANDATORY = iCopyFromEntity.MANDATORY
        mNewEntity.HIDDEN = iCopyFromEntity.HIDDEN
        mNewEntity.DSP_TITLE = iCopyFromEntity.DSP_TITLE
        mNewEntity.DSP_LEN = iCopyFromEntity.DSP_LEN
        mNewEntity.DSP_TP = iCopyFromEntity.DSP_TP
        mNewEntity.DSP_ROWS = iCopyFromEntity.DSP_ROWS
        mNewEntity.II_CLASS = iCopyFromEntity.II_CLASS
        mNewEntity.LOG_HS = iCopyFromEntity.LOG_HS
        mNewEntity.ALLOW_MODIFY = iCopyFromEntity.ALLOW_MODIFY
        mNewEntity.ACTIVE = iCopyFromEntity.ACTIVE
        mNewEntity.LC = iCopyFromEntity.LC
        mNewEntity.LC_VERSION = iCopyFromEntity.LC_VERSION
        mNewEntity.SS = iCopyFromEntity.SS
        mNewEntity.COMMENT_REQUIRED = iCopyFromEntity.COMMENT_REQUIRED
        mNewEntity.CALC_FORMULA = iCopyFromEntity.CALC_FORMULA
        mNewEntity.IIVALUEF = iCopyFromEntity.IIVALUEF
        mNewEntity.IDENTIFIER = iCopyFromEntity.IDENTIFIER
        mNewEntity.RADIO_BUTTON_GROUP = iCopyFromEntity.RADIO_BUTTON_GROUP
        mNewEntity.AR = iCopyFromEntity.AR
        mNewEntity.WHAT = What.i18n563.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Ac row at the Ii level. IC, ICNODE, II and IINODE place it, UP, US and AR are copied, and
    ''' only SC changes.
    ''' </summary>
    Public Shared Function CloneScIiAc(iCopyFromEntity As RndvScIiAc, iNewID As Decimal) As RndvScIiAc
        Dim mNewEntity As New RndvScIiAc
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.II = iCopyFromEntity.II
        mNewEntity.IINODE = iCopyFromEntity.IINODE
        mNewEntity.UP = iCopyFromEntity.UP
        mNewEntity.US = iCopyFromEntity.US
        mNewEntity.AR = iCopyFromEntity.AR
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Language row for an Ii entry, keeping II_SHORT_DESC, IIVALUE and DSP_TITLE for one LANG_ID.
    ''' Its node columns are the same ones CloneScIi keeps, so the pair still lines up under the new
    ''' SC.
    ''' </summary>
    Public Shared Function CloneScIiLang(iCopyFromEntity As RndvScIiLang, iNewID As Decimal) As RndvScIiLang
        Dim mNewEntity As New RndvScIiLang
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.II = iCopyFromEntity.II
        mNewEntity.IINODE = iCopyFromEntity.IINODE
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.II_SHORT_DESC = iCopyFromEntity.II_SHORT_DESC
        mNewEntity.IIVALUE = iCopyFromEntity.IIVALUE
        mNewEntity.DSP_TITLE = iCopyFromEntity.DSP_TITLE
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies the spreadsheet row attached to an Ii entry. ID is copied, not generated, so the
    ''' clone shares the source's ID value and differs from it only in SC.
    ''' </summary>
    Public Shared Function CloneScIiSpreadSheet(iCopyFromEntity As RndvScIiSpreadSheet, iNewID As Decimal) As RndvScIiSpreadSheet
        Dim mNewEntity As New RndvScIiSpreadSheet
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.II = iCopyFromEntity.II
        mNewEntity.IINODE = iCopyFromEntity.IINODE
        mNewEntity.ID = iCopyFromEntity.ID
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies one Ii spreadsheet cell with its formatting, FORMULA and VALUE. SS_ID, WS_ID, ROW_ID
    ''' and ID are copied unchanged, so a cell whose SS_ID equalled its source spreadsheet's ID
    ''' still equals that spreadsheet clone's ID when both use the same iNewID. For example, a
    ''' spreadsheet with ID 7 and a cell with SS_ID 7 under SC 1001 become ID 7 and SS_ID 7 under SC
    ''' 2002.
    ''' </summary>
    Public Shared Function CloneScIiSpreadSheetCell(iCopyFromEntity As RndvScIiSpreadSheetCell, iNewID As Decimal) As RndvScIiSpreadSheetCell
        Dim mNewEntity As New RndvScIiSpreadSheetCell
        mNewEntity.SC = iNewID
        mNewEntity.IC = iCopyFromEntity.IC
        mNewEntity.ICNODE = iCopyFromEntity.ICNODE
        mNewEntity.II = iCopyFromEntity.II
        mNewEntity.IINODE = iCopyFromEntity.IINODE
        mNewEntity.SS_ID = iCopyFromEntity.SS_ID
        mNewEntity.WS_ID = iCopyFromEntity.WS_ID
        mNewEntity.ROW_ID = iCopyFromEntity.ROW_ID
        mNewEntity.ID = iCopyFromEntity.ID
        ' The formatting list from BACKGROUND to WRAP is repeated in CloneScMeCellSpreadSheetCell,
        ' which also copies VALUE_F and VALUE_R. A column added to either entity has to be listed
        ' in its own function.
        mNewEntity.BACKGROUND = iCopyFromEntity.BACKGROUND
        mNewEntity.BOLD = iCopyFromEntity.BOLD
        mNewEntity.BORDER_BOTTOM_SIZE = iCopyFromEntity.BORDER_BOTTOM_SIZE
        mNewEntity.BORDER_BOTTOM_COLOR = iCopyFromEntity.BORDER_BOTTOM_COLOR
        mNewEntity.BORDER_LEFT_SIZE = iCopyFromEntity.BORDER_LEFT_SIZE
        mNewEntity.BORDER_LEFT_COLOR = iCopyFromEntity.BORDER_LEFT_COLOR
        mNewEntity.BORDER_TOP_SIZE = iCopyFromEntity.BORDER_TOP_SIZE
        mNewEntity.BORDER_TOP_COLOR = iCopyFromEntity.BORDER_TOP_COLOR
        mNewEntity.BORDER_RIGHT_SIZE = iCopyFromEntity.BORDER_RIGHT_SIZE
        mNewEntity.BORDER_RIGHT_COLOR = iCopyFromEntity.BORDER_RIGHT_COLOR
        mNewEntity.COLOR = iCopyFromEntity.COLOR
        mNewEntity.EDITOR = iCopyFromEntity.EDITOR
        mNewEntity.ENABLE = iCopyFromEntity.ENABLE
        mNewEntity.FONT = iCopyFromEntity.FONT
        mNewEntity.FONT_SIZE = iCopyFromEntity.FONT_SIZE
        mNewEntity.FORMAT = iCopyFromEntity.FORMAT
        mNewEntity.FORMULA = iCopyFromEntity.FORMULA
        mNewEntity.ITALIC = iCopyFromEntity.ITALIC
        mNewEntity.LINK = iCopyFromEntity.LINK
        mNewEntity.TEXT_ALIGN = iCopyFromEntity.TEXT_ALIGN
        mNewEntity.UNDERLINE = iCopyFromEntity.UNDERLINE
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        mNewEntity.VERTICAL_ALIGN = iCopyFromEntity.VERTICAL_ALIGN
        mNewEntity.WRAP = iCopyFromEntity.WRAP
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Language row for the head record, holding one LANG_ID with its ST_SHORT_DESC and
    ''' DESCRIPTION. No ST column is set here, only the short description and text.
    ''' </summary>
    Public Shared Function CloneScLang(iCopyFromEntity As RndvScLang, iNewID As Decimal) As RndvScLang
        Dim mNewEntity As New RndvScLang
        mNewEntity.SC = iNewID
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.ST_SHORT_DESC = iCopyFromEntity.ST_SHORT_DESC
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies an Lo row, keeping LO_TYPE, SEQUENCE and LO. SEQUENCE is not renumbered, so rows
    ''' cloned together keep the source's sequence values, for example 1, 2, 3 stays 1, 2, 3.
    ''' </summary>
    Public Shared Function CloneScLo(iCopyFromEntity As RndvScLo, iNewID As Decimal) As RndvScLo
        Dim mNewEntity As New RndvScLo
        mNewEntity.SC = iNewID
        mNewEntity.LO_TYPE = iCopyFromEntity.LO_TYPE
        mNewEntity.SEQUENCE = iCopyFromEntity.SEQUENCE
        mNewEntity.LO = iCopyFromEntity.LO
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies an Me row, keeping its PG/PGNODE, PA/PANODE and ME/MENODE placement, the results
    ''' VALUE_F and VALUE_S, and the planning, execution and equipment columns. WHAT is set from
    ''' What.i18n339.
    ''' </summary>
    Public Shared Function CloneScMe(iCopyFromEntity As RndvScMe, iNewID As Decimal) As RndvScMe
        Dim mNewEntity As New RndvScMe
        mNewEntity.SC = iNewID
        ' SC_VALUE is taken from the source, not from a parameter. After cloning it still holds
        ' the source row's value while SC holds iNewID; CloneSc is the only function in this class
        ' that writes a new SC_VALUE.
        mNewEntity.SC_VALUE = iCopyFromEntity.SC_VALUE
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.ME_SHORT_DESC = iCopyFromEntity.ME_SHORT_DESC
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.MT_VERSION = iCopyFromEntity.MT_VERSION
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        mNewEntity.VALUE_F = iCopyFromEntity.VALUE_F
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        mNewEntity.UNIT = iCopyFromEntity.UNIT
        ' EXEC_START_DATE, EXEC_END_DATE, EXECUTOR, ASSIGN_DATE and ASSIGNED_BY are copied, so the
        ' clone carries the source's dates and names in these columns.
        mNewEntity.EXEC_START_DATE = iCopyFromEntity.EXEC_START_DATE
        mNewEntity.EXEC_END_DATE = iCopyFromEntity.EXEC_END_DATE
        mNewEntity.EXECUTOR = iCopyFromEntity.EXECUTOR
        mNewEntity.EQ = iCopyFromEntity.EQ
        mNewEntity.EQ_VERSION = iCopyFromEntity.EQ_VERSION
        mNewEntity.PLANNED_EXECUTOR = iCopyFromEntity.PLANNED_EXECUTOR
        mNewEntity.PLANNED_EQ = iCopyFromEntity.PLANNED_EQ
        mNewEntity.PLANNED_EQ_VERSION = iCopyFromEntity.PLANNED_EQ_VERSION
        mNewEntity.MANUALLY_ENTERED = iCopyFromEntity.MANUALLY_ENTERED
        mNewEntity.ALLOW_ADD = iCopyFromEntity.ALLOW_ADD
        mNewEntity.ASSIGN_DATE = iCopyFromEntity.ASSIGN_DATE
        mNewEntity.ASSIGNED_BY = iCopyFromEntity.ASSIGNED_BY
        mNewEntity.MANUALLY_ADDED = iCopyFromEntity.MANUALLY_ADDED
        mNewEntity.DELAY = iCopyFromEntity.DELAY
        mNewEntity.DELAY_UNIT = iCopyFromEntity.DELAY_UNIT
        mNewEntity.FORMAT = iCopyFromEntity.FORMAT
        mNewEntity.ACCURACY = iCopyFromEntity.ACCURACY
        mNewEntity.REAL_COST = iCopyFromEntity.REAL_COST
        mNewEntity.REAL_TIME = iCopyFromEntity.REAL_TIME
        mNewEntity.CALIBRATION = iCopyFromEntity.CALIBRATION
        mNewEntity.CONFIRM_COMPLETE = iCopyFromEntity.CONFIRM_COMPLETE
        mNewEntity.AUTORECALC = iCopyFromEntity.AUTORECALC
        mNewEntity.ME_RESULT_EDITABLE = iCopyFromEntity.ME_RESULT_EDITABLE
        mNewEntity.NEXT_CELL = iCopyFromEntity.NEXT_CELL
        mNewEntity.SOP = iCopyFromEntity.SOP
        mNewEntity.SOP_VERSION = iCopyFromEntity.SOP_VERSION
        ' PLAUS_LOW and PLAUS_HIGH are copied as a pair. Nothing here checks their order, so a
        ' source pair of 3 and 9 comes out as 3 and 9, and any inverted pair stays inverted.
        mNewEntity.PLAUS_LOW = iCopyFromEntity.PLAUS_LOW
        mNewEntity.PLAUS_HIGH = iCopyFromEntity.PLAUS_HIGH
        mNewEntity.WINSIZE_X = iCopyFromEntity.WINSIZE_X
        mNewEntity.WINSIZE_Y = iCopyFromEntity.WINSIZE_Y
        ' REANALYSIS is copied here and also by the Cell, CellInput, CellList and output clones,
        ' so their REANALYSIS values stay in step with this row when they come from matching
        ' source rows.
        mNewEntity.REANALYSIS = iCopyFromEntity.REANALYSIS
        mNewEntity.LAST_COMMENT = iCopyFromEntity.LAST_COMMENT
        mNewEntity.ME_CLASS = iCopyFromEntity.ME_CLASS
        mNewEntity.LOG_HS = iCopyFromEntity.LOG_HS
        mNewEntity.ALLOW_MODIFY = iCopyFromEntity.ALLOW_MODIFY
        mNewEntity.ACTIVE = iCopyFromEntity.ACTIVE
        mNewEntity.LC = iCopyFromEntity.LC
        mNewEntity.LC_VERSION = iCopyFromEntity.LC_VERSION
        mNewEntity.SS = iCopyFromEntity.SS
        mNewEntity.AR = iCopyFromEntity.AR
        mNewEntity.WHAT = What.i18n339.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Ac row at the Me level. It is placed by PG, PGNODE, PA, PANODE, ME and MENODE, with UP, US
    ''' and AR copied and no WHAT.
    ''' </summary>
    Public Shared Function CloneScMeAc(iCopyFromEntity As RndvScMeAc, iNewID As Decimal) As RndvScMeAc
        Dim mNewEntity As New RndvScMeAc
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.UP = iCopyFromEntity.UP
        mNewEntity.US = iCopyFromEntity.US
        mNewEntity.AR = iCopyFromEntity.AR
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Au row at the Me level. It copies the six placement columns with AU, AU_VERSION, AUSEQ and
    ''' VALUE, and sets WHAT from What.i18n553 like CloneScAu.
    ''' </summary>
    Public Shared Function CloneScMeAu(iCopyFromEntity As RndvScMeAu, iNewID As Decimal) As RndvScMeAu
        Dim mNewEntity As New RndvScMeAu
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AU_VERSION = iCopyFromEntity.AU_VERSION
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        mNewEntity.WHAT = What.i18n553.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Per-language VALUE for an Me-level Au entry. It carries the placement columns, AU and AUSEQ
    ''' so it matches its Au clone, and handles one LANG_ID per call.
    ''' </summary>
    Public Shared Function CloneScMeAuLang(iCopyFromEntity As RndvScMeAuLang, iNewID As Decimal) As RndvScMeAuLang
        Dim mNewEntity As New RndvScMeAuLang
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies a cell of an Me row: placement, CELL and CELLNODE, the values VALUE_F, VALUE_S and
    ''' VALUE_R, layout, calculation and validation settings. WHAT is set from What.i18n332.
    ''' </summary>
    Public Shared Function CloneScMeCell(iCopyFromEntity As RndvScMeCell, iNewID As Decimal) As RndvScMeCell
        Dim mNewEntity As New RndvScMeCell
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.REANALYSIS = iCopyFromEntity.REANALYSIS
        mNewEntity.CELL = iCopyFromEntity.CELL
        mNewEntity.CELL_SHORT_DESC = iCopyFromEntity.CELL_SHORT_DESC
        mNewEntity.CELLNODE = iCopyFromEntity.CELLNODE
        mNewEntity.DSP_TITLE = iCopyFromEntity.DSP_TITLE
        mNewEntity.VALUE_F = iCopyFromEntity.VALUE_F
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        mNewEntity.CELL_TP = iCopyFromEntity.CELL_TP
        mNewEntity.POS_X = iCopyFromEntity.POS_X
        mNewEntity.POS_Y = iCopyFromEntity.POS_Y
        mNewEntity.ALIGN = iCopyFromEntity.ALIGN
        mNewEntity.WINSIZE_X = iCopyFromEntity.WINSIZE_X
        mNewEntity.WINSIZE_Y = iCopyFromEntity.WINSIZE_Y
        mNewEntity.IS_PROTECTED = iCopyFromEntity.IS_PROTECTED
        mNewEntity.MANDATORY = iCopyFromEntity.MANDATORY
        mNewEntity.HIDDEN = iCopyFromEntity.HIDDEN
        mNewEntity.UNIT = iCopyFromEntity.UNIT
        mNewEntity.FORMAT = iCopyFromEntity.FORMAT
        mNewEntity.EQ = iCopyFromEntity.EQ
        mNewEntity.EQ_VERSION = iCopyFromEntity.EQ_VERSION
        ' CALC_TP, CALC_FORMULA, VALID_CF and, further down, POSTACTION_CF are copied as stored,
        ' so the clone keeps the source's calculation and check settings without any adjustment
        ' for the new SC.
        mNewEntity.CALC_TP = iCopyFromEntity.CALC_TP
        mNewEntity.CALC_FORMULA = iCopyFromEntity.CALC_FORMULA
        mNewEntity.VALID_CF = iCopyFromEntity.VALID_CF
        ' MAX_X, MAX_Y and MULTI_SELECT are copied here. The entries carrying INDEX_X and INDEX_Y
        ' are cloned separately by CloneScMeCellList.
        mNewEntity.MAX_X = iCopyFromEntity.MAX_X
        mNewEntity.MAX_Y = iCopyFromEntity.MAX_Y
        mNewEntity.MULTI_SELECT = iCopyFromEntity.MULTI_SELECT
        mNewEntity.COL_GROUP = iCopyFromEntity.COL_GROUP
        mNewEntity.COMMENT_REQUIRED = iCopyFromEntity.COMMENT_REQUIRED
        mNewEntity.POSTACTION_CF = iCopyFromEntity.POSTACTION_CF
        mNewEntity.VALUE_R = iCopyFromEntity.VALUE_R
        mNewEntity.RADIO_BUTTON_GROUP = iCopyFromEntity.RADIO_BUTTON_GROUP
        mNewEntity.WHAT = What.i18n332.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies the input definition of an Me cell. INPUT_TP, INPUT_SOURCE, INPUT_VERSION and the
    ''' INPUT_ node, version and REANALYSIS columns are copied unchanged, so they keep the values
    ''' they held in the source and only SC moves to iNewID. For example, SC 1001 with INPUT_ME "M"
    ''' becomes SC 2002 with INPUT_ME still "M".
    ''' </summary>
    Public Shared Function CloneScMeCellInput(iCopyFromEntity As RndvScMeCellInput, iNewID As Decimal) As RndvScMeCellInput
        Dim mNewEntity As New RndvScMeCellInput
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.REANALYSIS = iCopyFromEntity.REANALYSIS
        mNewEntity.CELL = iCopyFromEntity.CELL
        mNewEntity.INPUT_TP = iCopyFromEntity.INPUT_TP
        mNewEntity.INPUT_SOURCE = iCopyFromEntity.INPUT_SOURCE
        mNewEntity.INPUT_VERSION = iCopyFromEntity.INPUT_VERSION
        mNewEntity.INPUT_PG = iCopyFromEntity.INPUT_PG
        mNewEntity.INPUT_PGNODE = iCopyFromEntity.INPUT_PGNODE
        mNewEntity.INPUT_PP_VERSION = iCopyFromEntity.INPUT_PP_VERSION
        mNewEntity.INPUT_PA = iCopyFromEntity.INPUT_PA
        mNewEntity.INPUT_PANODE = iCopyFromEntity.INPUT_PANODE
        mNewEntity.INPUT_PR_VERSION = iCopyFromEntity.INPUT_PR_VERSION
        mNewEntity.INPUT_ME = iCopyFromEntity.INPUT_ME
        mNewEntity.INPUT_MENODE = iCopyFromEntity.INPUT_MENODE
        mNewEntity.INPUT_MT_VERSION = iCopyFromEntity.INPUT_MT_VERSION
        mNewEntity.INPUT_REANALYSIS = iCopyFromEntity.INPUT_REANALYSIS
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Per-language DSP_TITLE and VALUE_S of an Me cell for one LANG_ID. Unlike CloneScMeCell, no
    ''' REANALYSIS or CELLNODE column is set here.
    ''' </summary>
    Public Shared Function CloneScMeCellLang(iCopyFromEntity As RndvScMeCellLang, iNewID As Decimal) As RndvScMeCellLang
        Dim mNewEntity As New RndvScMeCellLang
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.CELL = iCopyFromEntity.CELL
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.DSP_TITLE = iCopyFromEntity.DSP_TITLE
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies one list entry of an Me cell, positioned by INDEX_X and INDEX_Y, with its VALUE_F,
    ''' VALUE_S and SELECTED flag. Each entry takes its own call, so a list of three entries needs
    ''' three calls with the same iNewID.
    ''' </summary>
    Public Shared Function CloneScMeCellList(iCopyFromEntity As RndvScMeCellList, iNewID As Decimal) As RndvScMeCellList
        Dim mNewEntity As New RndvScMeCellList
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.REANALYSIS = iCopyFromEntity.REANALYSIS
        mNewEntity.CELL = iCopyFromEntity.CELL
        mNewEntity.INDEX_X = iCopyFromEntity.INDEX_X
        mNewEntity.INDEX_Y = iCopyFromEntity.INDEX_Y
        mNewEntity.VALUE_F = iCopyFromEntity.VALUE_F
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        mNewEntity.SELECTED = iCopyFromEntity.SELECTED
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Per-language VALUE_S of a list entry. It carries INDEX_X and INDEX_Y so it still matches the
    ''' entry cloned by CloneScMeCellList.
    ''' </summary>
    Public Shared Function CloneScMeCellListLang(iCopyFromEntity As RndvScMeCellListLang, iNewID As Decimal) As RndvScMeCellListLang
        Dim mNewEntity As New RndvScMeCellListLang
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.CELL = iCopyFromEntity.CELL
        mNewEntity.INDEX_X = iCopyFromEntity.INDEX_X
        mNewEntity.INDEX_Y = iCopyFromEntity.INDEX_Y
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies an output setting of a list cell. It carries INDEX_Y but no INDEX_X, and its SAVE_
    ''' columns include SAVE_EQ and SAVE_EQ_VERSION. Every SAVE_ value is copied unchanged, so none
    ''' of them follows the new SC.
    ''' </summary>
    Public Shared Function CloneScMeCellListOutput(iCopyFromEntity As RndvScMeCellListOutput, iNewID As Decimal) As RndvScMeCellListOutput
        Dim mNewEntity As New RndvScMeCellListOutput
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.REANALYSIS = iCopyFromEntity.REANALYSIS
        mNewEntity.CELL = iCopyFromEntity.CELL
        mNewEntity.INDEX_Y = iCopyFromEntity.INDEX_Y
        mNewEntity.SAVE_TP = iCopyFromEntity.SAVE_TP
        mNewEntity.SAVE_PG = iCopyFromEntity.SAVE_PG
        mNewEntity.SAVE_PGNODE = iCopyFromEntity.SAVE_PGNODE
        mNewEntity.SAVE_PP_VERSION = iCopyFromEntity.SAVE_PP_VERSION
        mNewEntity.SAVE_PA = iCopyFromEntity.SAVE_PA
        mNewEntity.SAVE_PANODE = iCopyFromEntity.SAVE_PANODE
        mNewEntity.SAVE_PR_VERSION = iCopyFromEntity.SAVE_PR_VERSION
        mNewEntity.SAVE_ME = iCopyFromEntity.SAVE_ME
        mNewEntity.SAVE_MENODE = iCopyFromEntity.SAVE_MENODE
        mNewEntity.SAVE_MT_VERSION = iCopyFromEntity.SAVE_MT_VERSION
        mNewEntity.SAVE_EQ = iCopyFromEntity.SAVE_EQ
        mNewEntity.SAVE_EQ_VERSION = iCopyFromEntity.SAVE_EQ_VERSION
        mNewEntity.SAVE_ID = iCopyFromEntity.SAVE_ID
        mNewEntity.SAVE_IDNODE = iCopyFromEntity.SAVE_IDNODE
        mNewEntity.SAVE_REANALYSIS = iCopyFromEntity.SAVE_REANALYSIS
        ' CREATE_NEW is copied with the rest, so the clone keeps the source's setting for it.
        mNewEntity.CREATE_NEW = iCopyFromEntity.CREATE_NEW
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Output setting of a single Me cell. It copies SAVE_TP, the SAVE_ node and version columns,
    ''' SAVE_ID, SAVE_IDNODE, SAVE_REANALYSIS and CREATE_NEW, all unchanged. It has no INDEX_Y
    ''' column.
    ''' </summary>
    Public Shared Function CloneScMeCellOutput(iCopyFromEntity As RndvScMeCellOutput, iNewID As Decimal) As RndvScMeCellOutput
        Dim mNewEntity As New RndvScMeCellOutput
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.REANALYSIS = iCopyFromEntity.REANALYSIS
        mNewEntity.CELL = iCopyFromEntity.CELL
        mNewEntity.SAVE_TP = iCopyFromEntity.SAVE_TP
        mNewEntity.SAVE_PG = iCopyFromEntity.SAVE_PG
        mNewEntity.SAVE_PGNODE = iCopyFromEntity.SAVE_PGNODE
        mNewEntity.SAVE_PP_VERSION = iCopyFromEntity.SAVE_PP_VERSION
        mNewEntity.SAVE_PA = iCopyFromEntity.SAVE_PA
        mNewEntity.SAVE_PANODE = iCopyFromEntity.SAVE_PANODE
        mNewEntity.SAVE_PR_VERSION = iCopyFromEntity.SAVE_PR_VERSION
        mNewEntity.SAVE_ME = iCopyFromEntity.SAVE_ME
        mNewEntity.SAVE_MENODE = iCopyFromEntity.SAVE_MENODE
        mNewEntity.SAVE_MT_VERSION = iCopyFromEntity.SAVE_MT_VERSION
        mNewEntity.SAVE_ID = iCopyFromEntity.SAVE_ID
        mNewEntity.SAVE_IDNODE = iCopyFromEntity.SAVE_IDNODE
        mNewEntity.SAVE_REANALYSIS = iCopyFromEntity.SAVE_REANALYSIS
        mNewEntity.CREATE_NEW = iCopyFromEntity.CREATE_NEW
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Spreadsheet row of an Me cell, placed by the Me node columns and CELL. Its ID is copied, so
    ''' cells cloned with CloneScMeCellSpreadSheet Cell keep an SS_ID equal to it when both share an
    ''' iNewID.
    ''' </summary>
    Public Shared Function CloneScMeCellSpreadSheet(iCopyFromEntity As RndvScMeCellSpreadSheet, iNewID As Decimal) As RndvScMeCellSpreadSheet
        Dim mNewEntity As New RndvScMeCellSpreadSheet
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.CELL = iCopyFromEntity.CELL
        mNewEntity.ID = iCopyFromEntity.ID
        Return mNewEntity
    End Function
    ''' <summary>
    ''' One spreadsheet cell at the Me level. SS_ID, WS_ID, ROW_ID and ID are copied as they are,
    ''' and the formatting list matches CloneScIiSpreadSheetCell. VALUE_F and VALUE_R are copied in
    ''' addition to VALUE.
    ''' </summary>
    Public Shared Function CloneScMeCellSpreadSheetCell(iCopyFromEntity As RndvScMeCellSpreadSheetCell, iNewID As Decimal) As RndvScMeCellSpreadSheetCell
        Dim mNewEntity As New RndvScMeCellSpreadSheetCell
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.SS_ID = iCopyFromEntity.SS_ID
        mNewEntity.WS_ID = iCopyFromEntity.WS_ID
        mNewEntity.ROW_ID = iCopyFromEntity.ROW_ID
        mNewEntity.ID = iCopyFromEntity.ID
        mNewEntity.BACKGROUND = iCopyFromEntity.BACKGROUND
        mNewEntity.BOLD = iCopyFromEntity.BOLD
        mNewEntity.BORDER_BOTTOM_SIZE = iCopyFromEntity.BORDER_BOTTOM_SIZE
        mNewEntity.BORDER_BOTTOM_COLOR = iCopyFromEntity.BORDER_BOTTOM_COLOR
        mNewEntity.BORDER_LEFT_SIZE = iCopyFromEntity.BORDER_LEFT_SIZE
        mNewEntity.BORDER_LEFT_COLOR = iCopyFromEntity.BORDER_LEFT_COLOR
        mNewEntity.BORDER_TOP_SIZE = iCopyFromEntity.BORDER_TOP_SIZE
        mNewEntity.BORDER_TOP_COLOR = iCopyFromEntity.BORDER_TOP_COLOR
        mNewEntity.BORDER_RIGHT_SIZE = iCopyFromEntity.BORDER_RIGHT_SIZE
        mNewEntity.BORDER_RIGHT_COLOR = iCopyFromEntity.BORDER_RIGHT_COLOR
        mNewEntity.COLOR = iCopyFromEntity.COLOR
        mNewEntity.EDITOR = iCopyFromEntity.EDITOR
        mNewEntity.ENABLE = iCopyFromEntity.ENABLE
        mNewEntity.FONT = iCopyFromEntity.FONT
        mNewEntity.FONT_SIZE = iCopyFromEntity.FONT_SIZE
        mNewEntity.FORMAT = iCopyFromEntity.FORMAT
        mNewEntity.FORMULA = iCopyFromEntity.FORMULA
        mNewEntity.ITALIC = iCopyFromEntity.ITALIC
        mNewEntity.LINK = iCopyFromEntity.LINK
        mNewEntity.TEXT_ALIGN = iCopyFromEntity.TEXT_ALIGN
        mNewEntity.UNDERLINE = iCopyFromEntity.UNDERLINE
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        mNewEntity.VERTICAL_ALIGN = iCopyFromEntity.VERTICAL_ALIGN
        mNewEntity.WRAP = iCopyFromEntity.WRAP
        ' VALUE_F and VALUE_R have no counterpart in the Ii spreadsheet cell clone, so changes to
        ' one cell clone's value columns do not carry over to the other.
        mNewEntity.VALUE_F = iCopyFromEntity.VALUE_F
        mNewEntity.VALUE_R = iCopyFromEntity.VALUE_R
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Output setting of one Me spreadsheet cell. It is positioned by SS_ID, WS_ID, ROW_ID and ID,
    ''' and copies the SAVE_ columns, CREATE_NEW and UNIT. The SAVE_ values keep the source's values
    ''' and do not follow the new SC.
    ''' </summary>
    Public Shared Function CloneScMeCellSpreadSheetCellOutput(iCopyFromEntity As RndvScMeCellSpreadSheetCellOutput, iNewID As Decimal) As RndvScMeCellSpreadSheetCellOutput
        Dim mNewEntity As New RndvScMeCellSpreadSheetCellOutput
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.SS_ID = iCopyFromEntity.SS_ID
        mNewEntity.WS_ID = iCopyFromEntity.WS_ID
        mNewEntity.ROW_ID = iCopyFromEntity.ROW_ID
        mNewEntity.ID = iCopyFromEntity.ID
        mNewEntity.REANALYSIS = iCopyFromEntity.REANALYSIS
        mNewEntity.SAVE_TP = iCopyFromEntity.SAVE_TP
        mNewEntity.SAVE_PG = iCopyFromEntity.SAVE_PG
        mNewEntity.SAVE_PGNODE = iCopyFromEntity.SAVE_PGNODE
        mNewEntity.SAVE_PP_VERSION = iCopyFromEntity.SAVE_PP_VERSION
        mNewEntity.SAVE_PA = iCopyFromEntity.SAVE_PA
        mNewEntity.SAVE_PANODE = iCopyFromEntity.SAVE_PANODE
        mNewEntity.SAVE_PR_VERSION = iCopyFromEntity.SAVE_PR_VERSION
        mNewEntity.SAVE_ME = iCopyFromEntity.SAVE_ME
        mNewEntity.SAVE_MENODE = iCopyFromEntity.SAVE_MENODE
        mNewEntity.SAVE_MT_VERSION = iCopyFromEntity.SAVE_MT_VERSION
        mNewEntity.SAVE_ID = iCopyFromEntity.SAVE_ID
        mNewEntity.SAVE_IDNODE = iCopyFromEntity.SAVE_IDNODE
        mNewEntity.SAVE_REANALYSIS = iCopyFromEntity.SAVE_REANALYSIS
        mNewEntity.CREATE_NEW = iCopyFromEntity.CREATE_NEW
        mNewEntity.UNIT = iCopyFromEntity.UNIT
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Per-language ME_SHORT_DESC, DESCRIPTION and VALUE_S of an Me row for one LANG_ID. No WHAT is
    ''' set.
    ''' </summary>
    Public Shared Function CloneScMeLang(iCopyFromEntity As RndvScMeLang, iNewID As Decimal) As RndvScMeLang
        Dim mNewEntity As New RndvScMeLang
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.ME = iCopyFromEntity.ME
        mNewEntity.MENODE = iCopyFromEntity.MENODE
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.ME_SHORT_DESC = iCopyFromEntity.ME_SHORT_DESC
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies a Pa row with its placement, results, execution, calculation, alarm and validity
    ''' columns, and sets WHAT from What.i18n375.
    ''' </summary>
    Public Shared Function CloneScPa(iCopyFromEntity As RndvScPa, iNewID As Decimal) As RndvScPa
        Dim mNewEntity As New RndvScPa
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PA_SHORT_DESC = iCopyFromEntity.PA_SHORT_DESC
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.PR_VERSION = iCopyFromEntity.PR_VERSION
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        mNewEntity.VALUE_F = iCopyFromEntity.VALUE_F
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        mNewEntity.UNIT = iCopyFromEntity.UNIT
        mNewEntity.EXEC_START_DATE = iCopyFromEntity.EXEC_START_DATE
        mNewEntity.EXEC_END_DATE = iCopyFromEntity.EXEC_END_DATE
        mNewEntity.EXECUTOR = iCopyFromEntity.EXECUTOR
        mNewEntity.PLANNED_EXECUTOR = iCopyFromEntity.PLANNED_EXECUTOR
        mNewEntity.MANUALLY_ENTERED = iCopyFromEntity.MANUALLY_ENTERED
        mNewEntity.ASSIGN_DATE = iCopyFromEntity.ASSIGN_DATE
        mNewEntity.ASSIGNED_BY = iCopyFromEntity.ASSIGNED_BY
        mNewEntity.MANUALLY_ADDED = iCopyFromEntity.MANUALLY_ADDED
        mNewEntity.FORMAT = iCopyFromEntity.FORMAT
        mNewEntity.TD_INFO = iCopyFromEntity.TD_INFO
        mNewEntity.TD_INFO_UNIT = iCopyFromEntity.TD_INFO_UNIT
        mNewEntity.CONFIRM_UID = iCopyFromEntity.CONFIRM_UID
        mNewEntity.ALLOW_ANY_ME = iCopyFromEntity.ALLOW_ANY_ME
        mNewEntity.DELAY = iCopyFromEntity.DELAY
        mNewEntity.DELAY_UNIT = iCopyFromEntity.DELAY_UNIT
        ' MIN_NR_RESULTS, CALC_METHOD and CALC_CF are copied together. Nothing here recomputes
        ' VALUE_F or VALUE_S from the Me clones; the clone simply keeps the source's results.
        mNewEntity.MIN_NR_RESULTS = iCopyFromEntity.MIN_NR_RESULTS
        mNewEntity.CALC_METHOD = iCopyFromEntity.CALC_METHOD
        mNewEntity.CALC_CF = iCopyFromEntity.CALC_CF
        mNewEntity.ALARM_ORDER = iCopyFromEntity.ALARM_ORDER
        ' The VALID_SPECS, VALID_LIMITS and VALID_TARGET columns are copied for each of the A, B
        ' and C suffixes. The Spa, Spb and Spc rows themselves are cloned by their own functions.
        mNewEntity.VALID_SPECSA = iCopyFromEntity.VALID_SPECSA
        mNewEntity.VALID_SPECSB = iCopyFromEntity.VALID_SPECSB
        mNewEntity.VALID_SPECSC = iCopyFromEntity.VALID_SPECSC
        mNewEntity.VALID_LIMITSA = iCopyFromEntity.VALID_LIMITSA
        mNewEntity.VALID_LIMITSB = iCopyFromEntity.VALID_LIMITSB
        mNewEntity.VALID_LIMITSC = iCopyFromEntity.VALID_LIMITSC
        mNewEntity.VALID_TARGETA = iCopyFromEntity.VALID_TARGETA
        mNewEntity.VALID_TARGETB = iCopyFromEntity.VALID_TARGETB
        mNewEntity.VALID_TARGETC = iCopyFromEntity.VALID_TARGETC
        mNewEntity.LOG_EXCEPTIONS = iCopyFromEntity.LOG_EXCEPTIONS
        mNewEntity.REANALYSIS = iCopyFromEntity.REANALYSIS
        mNewEntity.LAST_COMMENT = iCopyFromEntity.LAST_COMMENT
        mNewEntity.PA_CLASS = iCopyFromEntity.PA_CLASS
        mNewEntity.LOG_HS = iCopyFromEntity.LOG_HS
        mNewEntity.ALLOW_MODIFY = iCopyFromEntity.ALLOW_MODIFY
        mNewEntity.ACTIVE = iCopyFromEntity.ACTIVE
        mNewEntity.LC = iCopyFromEntity.LC
        mNewEntity.LC_VERSION = iCopyFromEntity.LC_VERSION
        mNewEntity.SS = iCopyFromEntity.SS
        mNewEntity.AR = iCopyFromEntity.AR
        mNewEntity.WHAT = What.i18n375.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Ac row at the Pa level, placed by PG, PGNODE, PA and PANODE, with UP, US and AR copied.
    ''' </summary>
    Public Shared Function CloneScPaAc(iCopyFromEntity As RndvScPaAc, iNewID As Decimal) As RndvScPaAc
        Dim mNewEntity As New RndvScPaAc
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.UP = iCopyFromEntity.UP
        mNewEntity.US = iCopyFromEntity.US
        mNewEntity.AR = iCopyFromEntity.AR
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Au row at the Pa level, with WHAT from What.i18n553 like the head, Me and Pg Au clones.
    ''' </summary>
    Public Shared Function CloneScPaAu(iCopyFromEntity As RndvScPaAu, iNewID As Decimal) As RndvScPaAu
        Dim mNewEntity As New RndvScPaAu
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AU_VERSION = iCopyFromEntity.AU_VERSION
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        mNewEntity.WHAT = What.i18n553.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Per-language VALUE for a Pa-level Au entry. It matches its Au clone through PG, PGNODE, PA,
    ''' PANODE, AU and AUSEQ.
    ''' </summary>
    Public Shared Function CloneScPaAuLang(iCopyFromEntity As RndvScPaAuLang, iNewID As Decimal) As RndvScPaAuLang
        Dim mNewEntity As New RndvScPaAuLang
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies a Dc row of a Pa entry, keeping DC, VERSION, LAST_COMMENT, ASSIGN_DATE and
    ''' ASSIGNED_BY. The assignment date and user stay those of the source, and no WHAT is set.
    ''' </summary>
    Public Shared Function CloneScPaDc(iCopyFromEntity As RndvScPaDc, iNewID As Decimal) As RndvScPaDc
        Dim mNewEntity As New RndvScPaDc
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.DC = iCopyFromEntity.DC
        mNewEntity.VERSION = iCopyFromEntity.VERSION
        mNewEntity.LAST_COMMENT = iCopyFromEntity.LAST_COMMENT
        mNewEntity.ASSIGN_DATE = iCopyFromEntity.ASSIGN_DATE
        mNewEntity.ASSIGNED_BY = iCopyFromEntity.ASSIGNED_BY
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Per-language PA_SHORT_DESC, DESCRIPTION and VALUE_S of a Pa row for one LANG_ID.
    ''' </summary>
    Public Shared Function CloneScPaLang(iCopyFromEntity As RndvScPaLang, iNewID As Decimal) As RndvScPaLang
        Dim mNewEntity As New RndvScPaLang
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.PA_SHORT_DESC = iCopyFromEntity.PA_SHORT_DESC
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies the limit, spec, deviation and TARGET columns of a Spa row. The nine value columns
    ''' are copied without checks, so an ordering such as LOW_LIMIT below HIGH_LIMIT holds in the
    ''' clone only if it held in the source. For example, LOW_LIMIT 2, TARGET 5 and HIGH_LIMIT 8
    ''' come out as 2, 5 and 8 under the new SC.
    ''' </summary>
    Public Shared Function CloneScPaSpa(iCopyFromEntity As RndvScPaSpa, iNewID As Decimal) As RndvScPaSpa
        Dim mNewEntity As New RndvScPaSpa
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.LOW_LIMIT = iCopyFromEntity.LOW_LIMIT
        mNewEntity.HIGH_LIMIT = iCopyFromEntity.HIGH_LIMIT
        mNewEntity.LOW_SPEC = iCopyFromEntity.LOW_SPEC
        mNewEntity.HIGH_SPEC = iCopyFromEntity.HIGH_SPEC
        mNewEntity.LOW_DEV = iCopyFromEntity.LOW_DEV
        mNewEntity.REL_LOW_DEV = iCopyFromEntity.REL_LOW_DEV
        mNewEntity.TARGET = iCopyFromEntity.TARGET
        mNewEntity.HIGH_DEV = iCopyFromEntity.HIGH_DEV
        mNewEntity.REL_HIGH_DEV = iCopyFromEntity.REL_HIGH_DEV
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Same column list as CloneScPaSpa, for the Spb type. The three Sp functions are alike line
    ''' for line, so a column added to one of these types needs adding to the function that clones
    ''' it.
    ''' </summary>
    Public Shared Function CloneScPaSpb(iCopyFromEntity As RndvScPaSpb, iNewID As Decimal) As RndvScPaSpb
        Dim mNewEntity As New RndvScPaSpb
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.LOW_LIMIT = iCopyFromEntity.LOW_LIMIT
        mNewEntity.HIGH_LIMIT = iCopyFromEntity.HIGH_LIMIT
        mNewEntity.LOW_SPEC = iCopyFromEntity.LOW_SPEC
        mNewEntity.HIGH_SPEC = iCopyFromEntity.HIGH_SPEC
        mNewEntity.LOW_DEV = iCopyFromEntity.LOW_DEV
        mNewEntity.REL_LOW_DEV = iCopyFromEntity.REL_LOW_DEV
        mNewEntity.TARGET = iCopyFromEntity.TARGET
        mNewEntity.HIGH_DEV = iCopyFromEntity.HIGH_DEV
        mNewEntity.REL_HIGH_DEV = iCopyFromEntity.REL_HIGH_DEV
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Spc counterpart of CloneScPaSpa, copying the same placement and nine value columns.
    ''' </summary>
    Public Shared Function CloneScPaSpc(iCopyFromEntity As RndvScPaSpc, iNewID As Decimal) As RndvScPaSpc
        Dim mNewEntity As New RndvScPaSpc
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PA = iCopyFromEntity.PA
        mNewEntity.PANODE = iCopyFromEntity.PANODE
        mNewEntity.LOW_LIMIT = iCopyFromEntity.LOW_LIMIT
        mNewEntity.HIGH_LIMIT = iCopyFromEntity.HIGH_LIMIT
        mNewEntity.LOW_SPEC = iCopyFromEntity.LOW_SPEC
        mNewEntity.HIGH_SPEC = iCopyFromEntity.HIGH_SPEC
        mNewEntity.LOW_DEV = iCopyFromEntity.LOW_DEV
        mNewEntity.REL_LOW_DEV = iCopyFromEntity.REL_LOW_DEV
        mNewEntity.TARGET = iCopyFromEntity.TARGET
        mNewEntity.HIGH_DEV = iCopyFromEntity.HIGH_DEV
        mNewEntity.REL_HIGH_DEV = iCopyFromEntity.REL_HIGH_DEV
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies a Pg row with PP_VERSION, CONTEXT and CONTEXT_KEY1 to CONTEXT_KEY5, its results,
    ''' execution and flag columns. WHAT is set from What.i18n394.
    ''' </summary>
    Public Shared Function CloneScPg(iCopyFromEntity As RndvScPg, iNewID As Decimal) As RndvScPg
        Dim mNewEntity As New RndvScPg
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PG_SHORT_DESC = iCopyFromEntity.PG_SHORT_DESC
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.PP_VERSION = iCopyFromEntity.PP_VERSION
        mNewEntity.CONTEXT = iCopyFromEntity.CONTEXT
        ' The five CONTEXT_KEY columns are copied unchanged and none is rewritten from iNewID. Any
        ' of them that held the source's SC value still holds that old value in the clone.
        mNewEntity.CONTEXT_KEY1 = iCopyFromEntity.CONTEXT_KEY1
        mNewEntity.CONTEXT_KEY2 = iCopyFromEntity.CONTEXT_KEY2
        mNewEntity.CONTEXT_KEY3 = iCopyFromEntity.CONTEXT_KEY3
        mNewEntity.CONTEXT_KEY4 = iCopyFromEntity.CONTEXT_KEY4
        mNewEntity.CONTEXT_KEY5 = iCopyFromEntity.CONTEXT_KEY5
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        mNewEntity.VALUE_F = iCopyFromEntity.VALUE_F
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        mNewEntity.UNIT = iCopyFromEntity.UNIT
        mNewEntity.EXEC_START_DATE = iCopyFromEntity.EXEC_START_DATE
        mNewEntity.EXEC_END_DATE = iCopyFromEntity.EXEC_END_DATE
        mNewEntity.EXECUTOR = iCopyFromEntity.EXECUTOR
        mNewEntity.PLANNED_EXECUTOR = iCopyFromEntity.PLANNED_EXECUTOR
        mNewEntity.MANUALLY_ENTERED = iCopyFromEntity.MANUALLY_ENTERED
        mNewEntity.ASSIGN_DATE = iCopyFromEntity.ASSIGN_DATE
        mNewEntity.ASSIGNED_BY = iCopyFromEntity.ASSIGNED_BY
        mNewEntity.MANUALLY_ADDED = iCopyFromEntity.MANUALLY_ADDED
        mNewEntity.FORMAT = iCopyFromEntity.FORMAT
        mNewEntity.CONFIRM_ASSIGN = iCopyFromEntity.CONFIRM_ASSIGN
        mNewEntity.ALLOW_ANY_PR = iCopyFromEntity.ALLOW_ANY_PR
        ' NEVER_CREATE_METHODS and ALLOW_ANY_PR are copied with the rest. Nothing in this function
        ' creates Pa or Me rows; those are cloned by their own functions.
        mNewEntity.NEVER_CREATE_METHODS = iCopyFromEntity.NEVER_CREATE_METHODS
        mNewEntity.DELAY = iCopyFromEntity.DELAY
        mNewEntity.DELAY_UNIT = iCopyFromEntity.DELAY_UNIT
        mNewEntity.REANALYSIS = iCopyFromEntity.REANALYSIS
        mNewEntity.LAST_COMMENT = iCopyFromEntity.LAST_COMMENT
        mNewEntity.PG_CLASS = iCopyFromEntity.PG_CLASS
        mNewEntity.LOG_HS = iCopyFromEntity.LOG_HS
        mNewEntity.ALLOW_MODIFY = iCopyFromEntity.ALLOW_MODIFY
        mNewEntity.ACTIVE = iCopyFromEntity.ACTIVE
        mNewEntity.LC = iCopyFromEntity.LC
        mNewEntity.LC_VERSION = iCopyFromEntity.LC_VERSION
        mNewEntity.SS = iCopyFromEntity.SS
        mNewEntity.AR = iCopyFromEntity.AR
        mNewEntity.WHAT = What.i18n394.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Ac row at the Pg level, placed by PG and PGNODE, with UP, US and AR copied.
    ''' </summary>
    Public Shared Function CloneScPgAc(iCopyFromEntity As RndvScPgAc, iNewID As Decimal) As RndvScPgAc
        Dim mNewEntity As New RndvScPgAc
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.UP = iCopyFromEntity.UP
        mNewEntity.US = iCopyFromEntity.US
        mNewEntity.AR = iCopyFromEntity.AR
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Au row at the Pg level, keeping AU, AU_VERSION, AUSEQ and VALUE, with WHAT from
    ''' What.i18n553.
    ''' </summary>
    Public Shared Function CloneScPgAu(iCopyFromEntity As RndvScPgAu, iNewID As Decimal) As RndvScPgAu
        Dim mNewEntity As New RndvScPgAu
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AU_VERSION = iCopyFromEntity.AU_VERSION
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        mNewEntity.WHAT = What.i18n553.GetDescription()
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Per-language VALUE for a Pg-level Au entry. It matches its Au clone by PG, PGNODE, AU and
    ''' AUSEQ.
    ''' </summary>
    Public Shared Function CloneScPgAuLang(iCopyFromEntity As RndvScPgAuLang, iNewID As Decimal) As RndvScPgAuLang
        Dim mNewEntity As New RndvScPgAuLang
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.AU = iCopyFromEntity.AU
        mNewEntity.AUSEQ = iCopyFromEntity.AUSEQ
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.VALUE = iCopyFromEntity.VALUE
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Per-language PG_SHORT_DESC, DESCRIPTION and VALUE_S of a Pg row for one LANG_ID.
    ''' </summary>
    Public Shared Function CloneScPgLang(iCopyFromEntity As RndvScPgLang, iNewID As Decimal) As RndvScPgLang
        Dim mNewEntity As New RndvScPgLang
        mNewEntity.SC = iNewID
        mNewEntity.PG = iCopyFromEntity.PG
        mNewEntity.PGNODE = iCopyFromEntity.PGNODE
        mNewEntity.LANG_ID = iCopyFromEntity.LANG_ID
        mNewEntity.PG_SHORT_DESC = iCopyFromEntity.PG_SHORT_DESC
        mNewEntity.DESCRIPTION = iCopyFromEntity.DESCRIPTION
        mNewEntity.VALUE_S = iCopyFromEntity.VALUE_S
        Return mNewEntity
    End Function
    ''' <summary>
    ''' Copies a row holding SC_CHILD and SEQ, and only SC is replaced. SC_CHILD keeps the source
    ''' value, so SC 1001, SC_CHILD 1005 and SEQ 1 become SC 2002, SC_CHILD 1005 and SEQ 1; a caller
    ''' that also clones 1005 has to set SC_CHILD itself.
    ''' </summary>
    Public Shared Function CloneScSc(iCopyFromEntity As RndvScSc, iNewID As Decimal) As RndvScSc
        Dim mNewEntity As New RndvScSc
        mNewEntity.SC = iNewID
        mNewEntity.SC_CHILD = iCopyFromEntity.SC_CHILD
        mNewEntity.SEQ = iCopyFromEntity.SEQ
        Return mNewEntity
    End Function
End Class
