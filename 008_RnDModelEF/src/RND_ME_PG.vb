' Defines two entity classes tied to one cell, both derived from BaseEntity and both formatting
' themselves through RnDConnection.GetStringFunction. RndvScMeCellOutput implements IOutputTarget
' with identifying decimals and nullable SAVE_* values. Its save type is stored as text and read
' back as a SaveType enum. RndvScMeCellSpreadSheet links a cell to an RndvSpreadSheetOp through an
' ID and a navigation property, keyed by eight numbered parts.
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvScMeCellOutput
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules, RnD.Common.IEntity, RnD.Common.Interfaces.IOutputTarget

    ''' <summary>
    ''' Backing field for SAVE_TP_STR. SAVE_TP reads and writes through it, so the text is the
    ''' stored form and the enum is derived from it.
    ''' </summary>
    Private _SAVE_TP_STR As String

    Public Property SC As Decimal Implements RnD.Common.Interfaces.IOutputTarget.SC

    Public Property PG As Decimal Implements RnD.Common.Interfaces.IOutputTarget.PG

    Public Property PGNODE As Decimal Implements RnD.Common.Interfaces.IOutputTarget.PGNODE

    Public Property PA As Decimal Implements RnD.Common.Interfaces.IOutputTarget.PA

    Public Property PANODE As Decimal Implements RnD.Common.Interfaces.IOutputTarget.PANODE

    Public Property [ME] As Decimal Implements RnD.Common.Interfaces.IOutputTarget.[ME]

    Public Property MENODE As Decimal Implements RnD.Common.Interfaces.IOutputTarget.MENODE

    Public Property REANALYSIS As Decimal Implements RnD.Common.Interfaces.IOutputTarget.REANALYSIS

    ''' <summary>
    ''' CELL is the only property in this class with an EntityKey attribute, at position 9. The
    ''' other identifying properties carry none here.
    ''' </summary>
    <EntityKey(9)>
    Public Property CELL As Decimal

    Public Property SAVE_PG As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_PG

    Public Property SAVE_PGNODE As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_PGNODE

    Public Property SAVE_PP_VERSION As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_PP_VERSION

    Public Property SAVE_PA As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_PA

    Public Property SAVE_PANODE As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_PANODE

    Public Property SAVE_PR_VERSION As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_PR_VERSION

    Public Property SAVE_ME As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_ME

    Public Property SAVE_MENODE As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_MENODE

    Public Property SAVE_MT_VERSION As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_MT_VERSION

    Public Property SAVE_IDNODE As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_IDNODE

    Public Property SAVE_REANALYSIS As Nullable(Of Decimal) Implements RnD.Common.Interfaces.IOutputTarget.SAVE_REANALYSIS

    Public Property CREATE_NEW As String Implements RnD.Common.Interfaces.IOutputTarget.CREATE_NEW

    <Obsolete>
    Public Property SAVE_TP_STR() As String
        Get
            Return _SAVE_TP_STR
        End Get
        Protected Set(ByVal value As String)
            _SAVE_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The getter converts the stored text with EdmFunctions.ConvertSaveType, and the setter stores
    ''' the enum's description from EnumExtensions.GetDescription. A value round-trips only if these
    ''' two helpers agree on each SaveType.
    ''' </summary>
    Public Property SAVE_TP() As SaveType Implements RnD.Common.Interfaces.IOutputTarget.SAVE_TP
        Get
            Return EdmFunctions.ConvertSaveType(SAVE_TP_STR)
        End Get
        Set(ByVal value As SaveType)
            SAVE_TP_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Public Property SAVE_ID As String

    ''' <summary>
    ''' Navigation to the parent cell, declared Overridable so a derived class can override it.
    ''' </summary>
    Public Overridable Property RndvScMeCell As RndvScMeCell

    ''' <summary>
    ''' Formatting is handed to RnDConnection.GetStringFunction with the entity itself as the
    ''' argument.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)

    End Function


End Class

Public Class RndvScMeCellSpreadSheet
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules, RnD.Common.IEntity, RnD.Common.Interfaces.ISpreadSheetEntityLink(Of RndvSpreadSheetOp)

    ''' <summary>
    ''' Key parts are numbered 1 through 8 in the order SC, PG, PGNODE, PA, PANODE, ME, MENODE,
    ''' CELL, matching the cell's identifying fields.
    ''' </summary>
    <EntityKey(1)>
    Public Property SC As Decimal

    <EntityKey(2)>
    Public Property PG As Decimal

    <EntityKey(3)>
    Public Property PGNODE As Decimal

    <EntityKey(4)>
    Public Property PA As Decimal

    <EntityKey(5)>
    Public Property PANODE As Decimal

    <EntityKey(6)>
    Public Property [ME] As Decimal

    <EntityKey(7)>
    Public Property MENODE As Decimal

    <EntityKey(8)>
    Public Property CELL As Decimal

    ''' <summary>
    ''' Not a key part. It satisfies the link interface and pairs with the RndvSpreadSheet
    ''' navigation below.
    ''' </summary>
    Public Property ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetEntityLink(Of RndvSpreadSheetOp).ID

    Public Overridable Property RndvScMeCell As RndvScMeCell

    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetOp Implements RnD.Common.Interfaces.ISpreadSheetEntityLink(Of RndvSpreadSheetOp).RndvSpreadSheet


    ''' <summary>
    ''' Same delegation to RnDConnection.GetStringFunction as in the output class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
