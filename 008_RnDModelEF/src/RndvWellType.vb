' Holds a well type record that takes part in auditing: the HistoryTable and HistoryDetails
' attributes tie it to RndvWellTypeHs and RndvWellTypeHsDetails, while the IAuditable members
' carry the WHAT text, the sequence numbers and the history switch for a change. The raw
' LOG_HS_STR column is exposed through the typed LOG_HS wrapper, and AuditableEntity returns the
' instance itself.
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes


''' <summary>
''' Represents the entity-type RndvWellType which maps to the view/table-type RND.RNDV_WELL_TYPE
''' </summary>
<HistoryTable(GetType(RndvWellTypeHs)), HistoryDetails(GetType(RndvWellTypeHsDetails))>
Public Class RndvWellType
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IHasSequence
#Region "Columns"

    <EntityKey(1)>
    Public Property WELL_TP As Decimal

    Public Property DESCRIPTION As String

    Public Property STYLE As String

    Public Property ASSIGNMENT_OBJ_TP As String

    Private _LOG_HS_STR As String

    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same backing field as LOG_HS_STR: the getter parses the stored text
    ''' with ConvertNullableBool, and the setter stores the enum's description string.
    ''' </summary>
    Public Property LOG_HS As Common.Enums.NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal Value As Common.Enums.NullableBool)
            LOG_HS_STR = Value.GetDescription
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the TR_VERB_SCOPE description it stays fixed, and any later
            ' assignment is dropped.
            If Not mWHAT = Common.Enums.What.TR_VERB_SCOPE.GetDescription Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' History recording starts enabled for every new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
