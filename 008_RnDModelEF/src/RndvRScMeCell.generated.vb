' Holds one cell row of the mapped view, identified by the nine-part key from SC to CELL. It
' stores enum-like and localizable values as raw strings behind protected setters, and typed or
' localized wrappers convert them on read and write. The constructor fills every backing string
' with a default so that those wrappers never start from Nothing. Cell-type and three-state values
' are stored as enum descriptions and parsed back through the converter functions on each read.
Imports System
Imports System.Data.Common
Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.MetaData

Partial Public Class RndvRScMeCell
    Inherits BaseEntity
    Implements IEntity

#Region "Constructor"

    Public Sub New()
        ' This runs before VALUE_S_COMPUTED is assigned, so the temp value is only provisional;
        ' the assignment further down replaces it through that property's setter.
        Me.VALUE_S_COMPUTED_TEMP = Me.VALUE_S_COMPUTED
        ' Types and flags are kept as the enum's description text; CELL_TP and the three-state
        ' wrappers convert this text back on every read.
        Me.CELL_TP_STR = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.CellType.Undefined)
        Me.DSP_TITLE_COMPUTED = "TO_BE_COMPUTED"
        Me.DSP_TITLE_MAIN = ""
        Me.IS_PROTECTED_STR = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.ThreeState.NotSpecified)
        Me.MANDATORY_STR = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.ThreeState.NotSpecified)
        Me.HIDDEN_STR = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.ThreeState.NotSpecified)
        ' Assigning through the setter also copies "TO_BE_COMPUTED" into VALUE_S_COMPUTED_TEMP,
        ' which VALUE_S reads whenever a language delegate is attached.
        Me.VALUE_S_COMPUTED = "TO_BE_COMPUTED"
        Me.VALUE_S_MAIN = ""
        Me.POS_X = 0D
        Me.POS_Y = 0D
        Me.ALIGN = "LFT"
        Me.WINSIZE_X = 0D
        Me.WINSIZE_Y = 0D
        ' The maximum extents start at 1, unlike the position and window sizes, which start at 0.
        Me.MAX_X = 1D
        Me.MAX_Y = 1D
        Me.MULTI_SELECT = "N"
        ' The language rows start as an empty set so that AttachLanguageEntity and LanguageView
        ' can use the collection without a null check.
        Me.RndvRScMeCellLang = New HashSet(Of RndvRScMeCellLang)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The ordinals 1 to 9 give the order of the composite key parts; CELLNODE carries no key
    ''' attribute, so it is not part of the key.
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
    <Attributes.EntityKey(8)>
    Public Property REANALYSIS As Decimal
    <Attributes.EntityKey(9)>
    Public Property CELL As Decimal
    Public Property CELLNODE As Decimal?

    Private _DSP_TITLE_COMPUTED As String
    ''' <summary>
    ''' The setter is protected, so outside code reads the stored title here but changes it only
    ''' through DSP_TITLE.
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
    Public Property VALUE_R As Double?

    Private _VALUE_S_COMPUTED As String
    <Obsolete>
    Public Property VALUE_S_COMPUTED As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_S_COMPUTED = value
            ' Every write is mirrored into the private temp value, which keeps VALUE_S in language
            ' mode in line with this column.
            VALUE_S_COMPUTED_TEMP = value
        End Set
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

    Private _CELL_TP_STR As String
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
    ''' Converts to and from CELL_TP_STR on each access; setting CellType.Undefined, for example,
    ''' stores that value's description, which is the constructor's default.
    ''' </summary>
    Public Property CELL_TP As CellType
        Get
            Return Enums.EdmFunctions.ConvertCellType(CELL_TP_STR)
        End Get
        Set(value As CellType)
            CELL_TP_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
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

    ''' <summary>
    ''' Works like CELL_TP: the value lives only as description text in IS_PROTECTED_STR and is
    ''' parsed again on every get.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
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
            Return Enums.EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(value As ThreeState)
            MANDATORY_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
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
            Return Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Overridable navigation properties let Entity Framework supply lazy-loading proxies;
    ''' RndvScMeCell is the parent that ParentView returns.
    ''' </summary>
    Public Overridable Property RndvRScMeCellLang As ICollection(Of RndvRScMeCellLang)
    Public Overridable Property RndvScMeCell As RndvScMeCell
    Public Overridable Property RndvRScMeCellSpreadSheet As RndvRScMeCellSpreadSheet

#End Region

#Region "Overrides"

    Public Overrides Function ToString() As String

        ' The text form is built entirely by the shared RnDConnection helper from this instance.
        Return RnDConnection.GetStringFunction(Me)

    End Function

#End Region

End Class
