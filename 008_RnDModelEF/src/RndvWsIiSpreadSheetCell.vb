' Three entity classes share one pattern: each inherits BaseEntity, implements IEventRules and
' IEntity, and exposes Overridable navigation properties to related entities. The first two also
' implement IAuditable and IHasAuditableEntity, name history types through attributes, and guard
' WHAT so that a validation-result marker, once stored, cannot be replaced. The third class stores
' a nullable flag as a string and exposes it through a typed NullableBool wrapper. All three build
' ToString through RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' The HistoryTable and HistoryDetails attributes name the types that hold this cell's history
''' records. The class carries its own key columns, the ISpreadSheetCell members and the audit
''' fields in one entity.
''' </summary>
<HistoryTable(GetType(RndvWsIcHs))>
<HistoryDetails(GetType(RndvWsIiSpreadSheetCellHsDetails))>
Public Class RndvWsIiSpreadSheetCell
    Inherits BaseEntity
    Implements IEventRules
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow)

#Region "IEntity"

    ''' <summary>
    ''' Unlike the other two classes, these key-like columns carry no EntityKey attributes.
    ''' </summary>
    Public Property WS() As System.Decimal
    Public Property IC() As System.Decimal
    Public Property ICNODE() As System.Decimal
    Public Property II() As System.Decimal
    Public Property IINODE() As System.Decimal

#End Region

#Region "RndvSpreadSheetCell"

    ''' <summary>
    ''' Size properties are Decimal? and can be null when no size is stored. Style flags such as
    ''' BOLD, ITALIC and WRAP are kept as strings, not Booleans.
    ''' </summary>
    Public Property SS_ID() As System.Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).SS_ID
    Public Property WS_ID() As System.Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WS_ID
    Public Property ROW_ID() As System.Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ROW_ID
    Public Property ID() As System.Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ID
    Public Property BACKGROUND() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BACKGROUND
    Public Property BOLD() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BOLD
    Public Property BORDER_BOTTOM_SIZE() As System.Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_BOTTOM_SIZE
    Public Property BORDER_BOTTOM_COLOR() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_BOTTOM_COLOR
    Public Property BORDER_LEFT_SIZE() As System.Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_LEFT_SIZE
    Public Property BORDER_LEFT_COLOR() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_LEFT_COLOR
    Public Property BORDER_TOP_SIZE() As System.Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_TOP_SIZE
    Public Property BORDER_TOP_COLOR() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_TOP_COLOR
    Public Property BORDER_RIGHT_SIZE() As System.Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_RIGHT_SIZE
    Public Property BORDER_RIGHT_COLOR() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_RIGHT_COLOR
    Public Property COLOR() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).COLOR
    Public Property EDITOR() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).EDITOR
    Public Property ENABLE() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ENABLE
    Public Property FONT() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FONT
    Public Property FONT_SIZE() As System.Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FONT_SIZE
    Public Property FORMAT() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FORMAT
    Public Property FORMULA() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FORMULA
    Public Property ITALIC() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ITALIC
    Public Property LINK() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).LINK
    Public Property TEXT_ALIGN() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).TEXT_ALIGN
    Public Property UNDERLINE() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).UNDERLINE
    Public Property VALUE() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).VALUE
    Public Property VERTICAL_ALIGN() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).VERTICAL_ALIGN
    Public Property WRAP() As System.String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WRAP

#End Region

#Region "IEventRules"

    ''' <summary>
    ''' Backing store for WHAT, kept private so every write goes through the guarded setter below.
    ''' </summary>
    Private Property mWHAT As String

    ''' <summary>
    ''' Shadows hides any WHAT member inherited from BaseEntity, so IAuditable callers reach this
    ''' guarded version.
    ''' </summary>
    Public Shadows Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' The test checks the value already stored, not the incoming one. After WHAT has been
            ' set to the WS_VALIDATION_RESULT description, any later assignment, such as a plain
            ' update marker, is silently dropped and the validation marker stays.
            If mWHAT <> RnD.Common.Enums.What.WS_VALIDATION_RESULT.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION() As System.String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As System.Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As System.Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Optional auto tracking cannot ignore readonly annotations"

    ''' <summary>
    ''' History tracking is on by default. A caller must set this to False before saving to skip
    ''' history for one instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

#End Region

#Region "IHasAuditableEntity"

    ''' <summary>
    ''' Returns the instance itself, so the cell acts as its own audit record for code that works
    ''' through IHasAuditableEntity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Overridable so the data layer can override it for lazy loading. Its type matches the
    ''' ISpreadSheetCell type argument.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetRow As RndvSpreadSheetOpRow Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).RndvSpreadSheetRow

    ''' <summary>
    ''' Formatting is delegated to RnDConnection.GetStringFunction, the same call the other two
    ''' classes use.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Links a row number under WS to an optional SC value. History goes to the type named by
''' HistoryTable, and no HistoryDetails type is given.
''' </summary>
<HistoryTable(GetType(RndvWsHs))>
Public Class RndvWsSc
    Inherits BaseEntity
    Implements IEventRules
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

#Region "IEntity"

    ''' <summary>
    ''' WS and ROWNR form the composite key in the order given by the EntityKey numbers.
    ''' </summary>
    <EntityKey(1)>
    Public Property WS() As System.Decimal
    <EntityKey(2)>
    Public Property ROWNR() As System.Decimal
    ''' <summary>
    ''' SC is nullable, so a row can exist without any linked value.
    ''' </summary>
    Public Property SC() As System.Decimal?

#End Region

#Region "IEventRules"

#Region "First spec refactoring"

    Private Property mWHAT As String

    Public Shadows Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Same one-way rule as the cell class: once the stored WHAT equals the
            ' WS_VALIDATION_RESULT description, further assignments are ignored.
            If mWHAT <> RnD.Common.Enums.What.WS_VALIDATION_RESULT.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

#End Region

    Public Property WHAT_DESCRIPTION() As System.String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As System.Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As System.Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Optional auto tracking cannot ignore readonly annotations"

    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

#End Region

#Region "IHasAuditableEntity"

    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Navigation properties to the related entities, Overridable like the cell's row reference.
    ''' </summary>
    Public Overridable Property RndvSc As RndvSc
    Public Overridable Property RndvWs As RndvWs

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Implements only IEventRules and IEntity, so it has no history attribute, no EnableHistory switch
''' and no WHAT guard.
''' </summary>
Public Class RndvWsScIi
    Inherits BaseEntity
    Implements IEventRules
    Implements IEntity

#Region "IEntity"

    ''' <summary>
    ''' The key spans eight consecutive EntityKey positions plus position 11 on II_SHORT_DESC_MAIN,
    ''' including the text column II_SHORT_DESC.
    ''' </summary>
    <EntityKey(1)>
    Public Property WS() As System.Decimal
    <EntityKey(2)>
    Public Property ROWNR() As System.Decimal
    <EntityKey(3)>
    Public Property SC() As System.Decimal
    <EntityKey(4)>
    Public Property IC() As System.Decimal
    <EntityKey(5)>
    Public Property ICNODE() As System.Decimal
    <EntityKey(6)>
    Public Property II() As System.Decimal
    <EntityKey(7)>
    Public Property II_SHORT_DESC() As System.String
    <EntityKey(8)>
    Public Property IINODE() As System.Decimal

    ''' <summary>
    ''' The stored string column. The setter is Protected, so outside code changes it only through
    ''' COMMENT_REQUIRED.
    ''' </summary>
    <Obsolete>
    Public Property COMMENT_REQUIRED_STR() As System.String
        Get
            Return _COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As System.String)
            _COMMENT_REQUIRED_STR = value
        End Set
    End Property
    Private _COMMENT_REQUIRED_STR As System.String

    ''' <summary>
    ''' Typed view over COMMENT_REQUIRED_STR. Reads convert the string with
    ''' EdmFunctions.ConvertNullableBool, and writes store the enum value's description, so both
    ''' directions go through that one string.
    ''' </summary>
    Public Property COMMENT_REQUIRED() As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
        End Get
        Set(value As NullableBool)
            COMMENT_REQUIRED_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Takes key position 11 and leaves positions 9 and 10 unused.
    ''' </summary>
    <Obsolete>
    <EntityKey(11)>
    Public Property II_SHORT_DESC_MAIN() As System.String

#End Region

#Region "IEventRules"

    ''' <summary>
    ''' Plain auto-properties. Without IAuditable there is no sticky validation-result rule here, so
    ''' WHAT can always be overwritten.
    ''' </summary>
    Public Property WHAT() As String
    Public Property WHAT_DESCRIPTION() As System.String
    Public Property TR_SEQ() As System.Decimal
    Public Property EV_SEQ() As System.Decimal

#End Region

    Public Overridable Property RndvWs As RndvWs
    Public Overridable Property RndvScIi As RndvScIi

    ''' <summary>
    ''' Uses the same shared formatter as the other classes.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
