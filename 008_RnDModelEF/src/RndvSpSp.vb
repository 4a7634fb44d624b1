' Entity that links one SP version to a child SP version. It is keyed by four columns in EntityKey
' order, has navigations to both RndvSp ends and uses the same WHAT setter guard as the cell
' entity.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel

<HistoryTable(GetType(RndvSpHs))>
Public Class RndvSpSp
    Inherits BaseEntity
    Implements IEventRules, IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' The composite key runs SP, SP_VERSION, CHILD_SP, CHILD_SP_VERSION, so a given parent and
    ''' child version pair can be stored only once.
    ''' </summary>
    <EntityKey(1)> Public Property SP As Decimal

    <EntityKey(2)> Public Property SP_VERSION As Decimal

    <EntityKey(3)> Public Property CHILD_SP As Decimal

    <EntityKey(4)> Public Property CHILD_SP_VERSION As Decimal

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the stored value is the NOT_ENTERED_WHAT_VALUE description, later sets are
            ' ignored.
            If mWHAT <> RnD.Common.Enums.What.NOT_ENTERED_WHAT_VALUE.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is recorded by default for each new link.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property Specification As RndvSp

    Public Overridable Property ChildSpecs As RndvSp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
