''' <summary>
''' Holds one audit header row, keyed by IP and VERSION at EntityKey positions 1 and 2. Its who,
''' what, when, why and detail fields are exposed through IStandardAuditEntity, so shared history
''' code can read this row without knowing the concrete class. The class has no logic of its own,
''' and ToString hands the instance to RnDConnection.GetStringFunction, as every class in this group
''' does.
''' </summary>
Public Class RndvIpHs
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IStandardAuditEntity

    Public Sub New()
    End Sub

    <Attributes.EntityKey(1)>
    Public Property IP As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION

    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY

    ''' <summary>
    ''' TR_SEQ and EV_SEQ carry no EntityKey attribute, and the detail classes in this group expose
    ''' the same two names through IExtendedAuditEntity.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS

    ''' <summary>
    ''' Gets or sets the identifier for the language type.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID

#Region "Navigation Properties"

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
