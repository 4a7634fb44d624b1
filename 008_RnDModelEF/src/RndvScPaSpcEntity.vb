' Entity with a five-part decimal key in EntityKey order, nullable limit, spec, deviation and
' target numbers, relative deviation strings, audit fields and a link to a parent RndvScPa.
' History goes to RndvScPaHs, shared with the Spa and Spb variants, and details go to
' RndvScPaSpcHsDetails. History is enabled from construction.
Imports System

Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Util
Imports RnD.Common.History
Imports LorriVio.Logger
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

  
<HistoryTable(GetType(RndvScPaHs))> _
<HistoryDetails(GetType(RndvScPaSpcHsDetails))> _
Partial Public class RndvScPaSpc
	Inherits BaseEntity
    Implements IEventRules, IEntity, IAuditable, IHasAuditableEntity

    Public Sub New()
	  ' Writes the auto-property's backing field so that history tracking is on before any caller
	  ' touches the object.
	  _EnableHistory = True
	End Sub
    <EntityKey(1)> _
    Public Property SC As Decimal
    <EntityKey(2)> _
    Public Property PG As Decimal
    <EntityKey(3)> _
    Public Property PGNODE As Decimal
    <EntityKey(4)> _
    Public Property PA As Decimal
    <EntityKey(5)> _
    Public Property PANODE As Decimal
    Public Property LOW_LIMIT As System.Nullable(Of Double)
    Public Property HIGH_LIMIT As System.Nullable(Of Double)
    Public Property LOW_SPEC As System.Nullable(Of Double)
    Public Property HIGH_SPEC As System.Nullable(Of Double)
    Public Property LOW_DEV As System.Nullable(Of Double)
    Public Property REL_LOW_DEV As String
    Public Property TARGET As System.Nullable(Of Double)
    Public Property HIGH_DEV As System.Nullable(Of Double)
    Public Property REL_HIGH_DEV As String
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Keeps What.RESULT_ALL's description once it is stored: later setter calls compare
            ' unequal as False and leave mWHAT unchanged. Until then, each assignment simply
            ' overwrites the previous value.
            If mWHAT <> Global.RnD.Common.Enums.What.RESULT_ALL.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    <IgnoreTrack()> _
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Hands back Me, making this row its own IAuditable for the IHasAuditableEntity contract.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvScPa As RndvScPa

	Public Overrides Function ToString() as String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class
