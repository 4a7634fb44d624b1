' Maps an attribute value attached to one cell of a parent record, identified by row, column,
' sequence and a versioned sub-object. The parent id is stored once and shown under two names. A
' seven-part composite key identifies each row.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

<HistoryTable(GetType(RndvPtHs))>
Partial Public Class RndvPtCellStAu
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    Public Sub New()
        EnableHistory = True
    End Sub

    Public Property PT As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID reads and writes the same hidden _PT field that backs PT, so both always hold
    ''' the same value. It is key part 1, and VERSION is part 2.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal
        Get
            Return _PT
        End Get
        Set(value As Decimal)
            _PT = value
        End Set
    End Property
    Private _VERSION As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property
    ''' <summary>
    ''' Key parts 3 to 7 narrow the parent and version down to a cell position, a sequence and a
    ''' versioned sub-object. AU, AU_VERSION, AUSEQ and VALUE are not key parts, so two rows that
    ''' differ only in them have the same key.
    ''' </summary>
    <EntityKey(3)>
    Public Property PTROW As Decimal
    <EntityKey(4)>
    Public Property PTCOLUMN As Decimal
    <EntityKey(5)>
    Public Property SEQ As Decimal
    <EntityKey(6)>
    Public Property ST As Decimal
    <EntityKey(7)>
    Public Property ST_VERSION As Decimal
    Public Property AU As Decimal
    Public Property AU_VERSION As Decimal
    Public Property AUSEQ As Decimal
    Public Property VALUE As String

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the PDM_DISABLE description is stored, later assignments are ignored.
            If Not (mWHAT = RnD.Common.Enums.What.PDM_DISABLE.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns itself, so the row is its own audit object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvStAu As RndvStAu
    Public Overridable Property RndvPtCellSt As RndvPtCellSt

    Public Overridable Property RndvAu As RndvAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
