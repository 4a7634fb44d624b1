' Persisted entity for one grid position of a PL, keyed by PL, row and column, with an optional SC
' value, style strings and a well type. FIXED_POSITION exposes a stored string column as a
' NullableBool. WHAT follows the same lock-once rule as the spreadsheet cell. History is on from
' construction.
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvPlHs))>
Public Class RndvPlSc
    Inherits BaseEntity
    Implements IAuditable, IHasAuditableEntity
    Sub New()
        EnableHistory = True
    End Sub
    ''' <summary>
    ''' Composite key in the order PL, ROWNR, COLNR, so two records with the same three values
    ''' collide.
    ''' </summary>
    <EntityKey(1)> Public Property PL As Decimal
    <EntityKey(2)> Public Property ROWNR As Decimal
    <EntityKey(3)> Public Property COLNR As Decimal
    Public Property SC As Decimal?


    Private _FIXED_POSITION_STR As String
    ''' <summary>
    ''' Raw stored text behind FIXED_POSITION. The setter is Protected, so outside code has to write
    ''' through the typed property.
    ''' </summary>
    <Obsolete> Public Property FIXED_POSITION_STR As String
        Get
            Return _FIXED_POSITION_STR
        End Get
        Protected Set(value As String)
            _FIXED_POSITION_STR = value
        End Set
    End Property
    Public Property FIXED_POSITION As NullableBool
        Get
            ' Each read parses the stored string afresh through EdmFunctions.ConvertNullableBool.
            ' Each write stores value.GetDescription back as text.
            Return EdmFunctions.ConvertNullableBool(FIXED_POSITION_STR)
        End Get
        Set(value As NullableBool)
            FIXED_POSITION_STR = value.GetDescription
        End Set
    End Property


    Public Property STYLE_VALIDATION As String
    Public Property STYLE_ASSIGNMENT As String
    Public Property STYLE_DATAENTRY As String

    Public Property WELL_TP As Decimal?
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT

        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The assignment is dropped once the stored value already equals the What.外箱側標
            ' description, so that value stays final.
            If (mWHAT = Global.RnD.Common.Enums.What.外箱側標.GetDescription) Then Exit Property
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory() As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns this row itself as its own audit record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvSc As RndvSc

    Public Overridable Property RndvPl As RndvPl

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
