' An auditable entity keyed by four ordered EntityKey parts that owns a collection of
' RndvPltMtCells and points to its parent RndvPlt. FIXED_POSITION exposes a NullableBool over a
' stored string and converts in both directions, while WHAT and the audit fields follow the same
' rules as in RndvPltMtCells. The attributes name RndvPltHs for history and RndvPltWellHsDetails
' for per-property details.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity.Spatial
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel

<HistoryTable(GetType(RndvPltHs))>
<HistoryDetails(GetType(RndvPltWellHsDetails))>
Public Class RndvPltWell
    Inherits BaseEntity
    Implements IEntity, IAuditable, RnD.Common.Interfaces.IHasAuditableEntity

    Private _FIXED_POSITION_STR As String

    Public Sub New()
        ' History is on by default, and the cell collection starts empty, so code can add to a new
        ' instance's collection without a null check.
        Me.EnableHistory = True
        Me.RndvPltMtCells = New HashSet(Of RndvPltMtCells)
    End Sub

    <EntityKey(1)>
    Public Property PT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property X_COORDINATE As Decimal

    <EntityKey(4)>
    Public Property Y_COORDINATE As Decimal

    Public Property WELL_TP As Decimal?

    Public Property IDENTIFICATION As Decimal?

    Public Property MT As Decimal?

    Public Property MT_VERSION As Decimal?

    Public Property MT_SEQ As Decimal?

    Public Property ST As Decimal?

    Public Property ST_VERSION As Decimal?

    ''' <summary>
    ''' Serves as the string store behind FIXED_POSITION. The protected setter leaves FIXED_POSITION
    ''' as the public way to write it.
    ''' </summary>
    <Obsolete>
    Public Property FIXED_POSITION_STR As String
        Get
            Return _FIXED_POSITION_STR
        End Get
        Protected Set(value As String)
            _FIXED_POSITION_STR = value
        End Set
    End Property

    Public Property FIXED_POSITION As NullableBool
        Get
            ' Each read converts the stored text again through EdmFunctions.ConvertNullableBool,
            ' so the result follows whatever string is held.
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(FIXED_POSITION_STR)
        End Get
        Set(value As NullableBool)
            ' Stores the enum's description text, which the getter converts back.
            FIXED_POSITION_STR = value.GetDescription
        End Set
    End Property

    Private Property mWHAT As String

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' This is the same lock as in RndvPltMtCells: after the What.X description is stored,
            ' new values are ignored.
            If Me.mWHAT <> RnD.Common.Enums.What.X.GetDescription Then
                Me.mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvPlt As RndvPlt

    Public Overridable Property RndvPltMtCells As ICollection(Of RndvPltMtCells)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
