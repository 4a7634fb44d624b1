' Holds one row keyed by nine decimals: WS, ROWNR, SC, and then the PG, PA and ME values each
' paired with a node number. It links the row to parents RndvWs and RndvScMe. REANALYSIS and a
' fixed-position flag are ordinary fields. The flag is stored as text and exposed as a
' NullableBool. Audit fields and the self-returning AuditableEntity make the row trackable, with
' history typed by RndvWsHs and details by RndvWsScMeHsDetails.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvWsHs))>
<HistoryDetails(GetType(RndvWsScMeHsDetails))>
Public Class RndvWsScMe
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IEventRules, IEntity, IAuditable, RnD.Common.Interfaces.IHasAuditableEntity

#Region "EF Properties"
    ''' <summary>
    ''' EntityKey numbers give the key order from 1 to 9. Each part starts at 0 until it is
    ''' assigned.
    ''' </summary>
    <EntityKey(1)>
    Public Property WS As Decimal = Nothing
    <EntityKey(2)>
    Public Property ROWNR As Decimal = Nothing
    <EntityKey(3)>
    Public Property SC As Decimal = Nothing
    <EntityKey(4)>
    Public Property PG As Decimal = Nothing
    <EntityKey(5)>
    Public Property PGNODE As Decimal = Nothing
    <EntityKey(6)>
    Public Property PA As Decimal = Nothing
    <EntityKey(7)>
    Public Property PANODE As Decimal = Nothing
    ''' <summary>
    ''' The brackets are needed because ME is a reserved word in Visual Basic and would otherwise
    ''' clash with Me.
    ''' </summary>
    <EntityKey(8)>
    Public Property [ME] As Decimal = Nothing
    <EntityKey(9)>
    Public Property MENODE As Decimal = Nothing
    ''' <summary>
    ''' REANALYSIS is not part of the key and starts at 0.
    ''' </summary>
    Public Property REANALYSIS As Decimal = Nothing
    ''' <summary>
    ''' FIXED_POSITION_STR holds the stored text. Its protected setter makes FIXED_POSITION the
    ''' public way to change it.
    ''' </summary>
    Private _FIXED_POSITION_STR As String
    <Obsolete>
    Public Property FIXED_POSITION_STR As String
        Get
            Return _FIXED_POSITION_STR
        End Get
        Protected Set(value As String)
            _FIXED_POSITION_STR = value
        End Set
    End Property
    Public Property FIXED_POSITION As RnD.Common.Enums.NullableBool
        Get
            ' The NullableBool is rebuilt from the stored text on each read through
            ' ConvertNullableBool.
            Return Enums.EdmFunctions.ConvertNullableBool(FIXED_POSITION_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            ' The enum's description is stored as the text, so a value round-trips only if
            ' ConvertNullableBool recognises that description.
            FIXED_POSITION_STR = value.GetDescription()
        End Set
    End Property
#End Region

#Region "EF Audit Properties"
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Set(value As String)
            ' Once WHAT equals the What.Unknown description, this check blocks every later
            ' assignment.
            If mWHAT <> Common.Enums.What.Unknown.GetDescription Then mWHAT = value
        End Set
        Get
            Return mWHAT
        End Get
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' EnableHistory starts True for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region
#Region "BOH - EF Navigation Properties"

#Region "Parent Relations"
    Public Overridable Property RndvWs As RndvWs
    Public Overridable Property RndvScMe As RndvScMe

#End Region

#Region "Child Relations"
#End Region


#End Region


#Region "Interface implementation"
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity supplies itself as the auditable record.
            Return Me
        End Get
    End Property
#End Region

#Region "BOH - String Function"
    Public Overrides Function ToString() As String
        ' The text form is delegated to RnDConnection.GetStringFunction with this row.
        Return RnDConnection.GetStringFunction(Me)

    End Function

#End Region

End Class
