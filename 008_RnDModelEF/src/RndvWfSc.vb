' Defines an auditable entity keyed by WF and SC that belongs to an RndvWf, with its history
' written to the RndvWfHs and RndvWfScHsDetails types named in the class attributes. The
' constructor turns history on. AuditableEntity returns the entity itself, so audit code that
' reaches it through IHasAuditableEntity reads the same WHAT, TR_SEQ and EV_SEQ values. ToString
' defers to RnDConnection.GetStringFunction.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvWfHs))>
<HistoryDetails(GetType(RndvWfScHsDetails))>
Public Class RndvWfSc
    Inherits BaseEntity
    Implements IEventRules
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    Public Sub New()
        EnableHistory = True
    End Sub

    <EntityKey(1)>
    Public Property WF As Decimal
    <EntityKey(2)>
    Public Property SC As Decimal

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the WfScDescription text, later assignments are ignored, so that
            ' value stays for the rest of the object's life.
            If mWHAT <> Global.RnD.Common.Enums.What.WfScDescription.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvWf As RndvWf
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
