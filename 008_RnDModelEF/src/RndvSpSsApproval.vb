Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports Enums = RnD.Common.Enums

''' <summary>
''' Spreadsheet approval data about changes not only by id or row version, but rather about ID + Set of cells.
''' The Table stores info about changes in Spreadsheets and cells.
''' Change = Date, Number of chnages = 1, Who. Change account in VER_UP = number changed cells from OLD to NEW version + VER_US (only new this are changes) + number of Rows changed.
''' </summary>
<HistoryTable(GetType(RndvSpHs))>
Public Class RndvSpSsApproval : Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity
    ' --- 2. Class C-Tors, create objects with parameters or not

    Public Sub New()
        ' History is on for every new approval, so its changes are recorded unless a caller turns
        ' this off.
        EnableHistory = True
    End Sub

#Region " Standard Data fields for Number Based Entity"
    ''' <summary>
    ''' Entity Primary Key for Sps 
    ''' </summary>
    <EntityKey(1)>
    Public Property SP As [Decimal]

    ''' <summary>
    ''' Identify spreadsheet related to work structure version. Not for OPID = 1. for OPID = 2 reference to RECOMMENDED_PATTERNS from RNDV_OP
    ''' </summary>
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    ''' <summary>
    ''' Spreadsheet identification number
    ''' </summary>
    <EntityKey(3)>
    Public Property SS As Decimal

    ''' <summary>
    ''' Number of Approver change VersionUp
    ''' </summary>
    <EntityKey(4)>
    Public Property SEQ As [Decimal]

    ''' <summary>
    ''' Version Up 
    ''' </summary>
    Public Property APPROVER_UP As Decimal?
    ''' <summary>
    ''' Version up - optional field during approval workflow
    ''' </summary>
    Public Property APPROVER_US As Decimal?

    ''' <summary>
    ''' Set of cells changed = Nr_Cells_changed in other locations
    ''' <para/>If more than one were changed in case version up is defined by others 
    ''' </summary>
    Public Property COUNT_UP As Decimal?

#End Region

#Region "IAuditable - Method for auto change required data"
    ''' <summary>
    ''' What Change
    ''' </summary>
    Private Property mWHAT As String
    ''' <summary>
    ''' What Change always value 'WOVU'
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            ' Nothing until the first assignment or until Entity Framework loads the stored value.
            Return mWHAT
        End Get
        Set
            ' Once WOVU is stored, every later assignment, Nothing included, is silently ignored.
            ' The first value written is kept only if it is WOVU; any other value can still be
            ' overwritten.
            If Not mWHAT = Common.Enums.What.WOVU.GetDescription Then mWHAT = Value
        End Set
    End Property
    ''' <summary>
    ''' Meaning of what
    ''' </summary>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    ''' <summary>
    ''' Here we will store Transaction number
    ''' </summary>
    <NotMapped>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    ''' <summary>
    ''' Here we will store Event Sequence Number in TR_SEQ
    ''' </summary>
    <NotMapped>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' NotMapped keeps this switch out of the table, so it goes back to True each time an entity is
    ''' constructed.
    ''' </summary>
    <NotMapped>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

#End Region

#Region "IHasAuditableEntity & ToString"
    ''' <summary>
    ''' The approval audits itself, so callers get the same instance back.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Object Spreadsheet 
    ''' </summary>
    Public Overridable Property RndvSs As RndvSs

    ''' <summary>
    ''' Object Spreadsheet
    ''' </summary>
    Public Overridable Property RndvSp As RndvSp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
