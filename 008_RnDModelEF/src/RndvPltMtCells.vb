' An auditable entity keyed by five ordered EntityKey parts and linked to its parent through the
' RndvPlt navigation property. The constructor switches history on, the HistoryTable attribute
' names RndvPltHs as its history type, and AuditableEntity hands back the instance itself. The
' WHAT setter refuses changes once the What.X description is stored.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity.Spatial
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel

<HistoryTable(GetType(RndvPltHs))>
Public Class RndvPltMtCells
    Inherits BaseEntity
    Implements IEntity, IAuditable, RnD.Common.Interfaces.IHasAuditableEntity

    Public Sub New()
        ' New instances start with history enabled, so callers must set EnableHistory to False to
        ' opt out.
        Me.EnableHistory = True
    End Sub

    <EntityKey(1)>
    Public Property PT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property X_COORDINATE As Decimal

    <EntityKey(4)>
    Public Property Y_COORDINATE As Decimal

    <EntityKey(5)>
    Public Property CELL As Decimal

    Private Property mWHAT As String

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the What.X description, later assignments are silently dropped. Any
            ' other stored value can still be replaced.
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

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
