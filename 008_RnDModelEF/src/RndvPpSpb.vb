' Stores a configuration record with low and high limits, specs, deviations and a target, keyed by
' PP, VERSION, PR and SEQ and scoped by a CONTEXT value with five context-key strings. The
' HistoryTable and HistoryDetails attributes tie it to RndvPpHs and RndvPpSpbHsDetails. The
' constructor turns EnableHistory on, so each new instance starts with history enabled.
' AuditableEntity hands out the entity itself as its IAuditable, and WHAT carries the change kind,
' with one value that sticks.
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvPpHs))>
<HistoryDetails(GetType(RndvPpSpbHsDetails))>
Public Class RndvPpSpb
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity
    Implements Common.Interfaces.IConfigurationalEntityWithContext

    Sub New()
        EnableHistory = True
    End Sub

#Region "Entity properties"

    <EntityKey(1)>
    Public Property PP As Decimal


    <EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' CONTEXT and its five keys carry no EntityKey here, though the detail rows key on them; they
    ''' fill the IConfigurationalEntityWithContext contract.
    ''' </summary>
    Public Property CONTEXT As Decimal Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT

    Public Property CONTEXT_KEY1 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY1

    Public Property CONTEXT_KEY2 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY2

    Public Property CONTEXT_KEY3 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY3

    Public Property CONTEXT_KEY4 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY4

    Public Property CONTEXT_KEY5 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY5

    <EntityKey(9)>
    Public Property PR As Decimal

    Public Property PR_VERSION As Decimal

    <EntityKey(11)>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' Nullable limits let any bound stay unset, while REL_LOW_DEV and REL_HIGH_DEV are strings
    ''' rather than numbers.
    ''' </summary>
    Public Property LOW_LIMIT As Nullable(Of Double)

    Public Property HIGH_LIMIT As Nullable(Of Double)

    Public Property LOW_SPEC As Nullable(Of Double)

    Public Property HIGH_SPEC As Nullable(Of Double)

    Public Property LOW_DEV As Nullable(Of Double)

    Public Property REL_LOW_DEV As String

    Public Property TARGET As Nullable(Of Double)

    Public Property HIGH_DEV As Nullable(Of Double)

    Public Property REL_HIGH_DEV As String

    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Grid description, later sets are dropped: setting Grid and then
            ' another value leaves Grid in place.
            If mWHAT <> Common.Enums.What.Grid.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' Returning Me means callers of IHasAuditableEntity reach this entity's own WHAT, TR_SEQ,
    ''' EV_SEQ and EnableHistory.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Overriden Methods"

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
#End Region

End Class
