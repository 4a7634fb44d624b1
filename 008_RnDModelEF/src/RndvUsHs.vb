Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' History row for RndvUsCm edits, named by that class's HistoryTable attribute. Only US is
''' marked as key, so rows for one user differ only by other columns such as TR_SEQ, EV_SEQ and
''' LOGDATE. LOGDATE is a DateTimeOffset, so each entry keeps the writer's UTC offset. LANG_ID is
''' nullable, so an entry need not carry a language.
''' </summary>
Public Class RndvUsHs
  Inherits BaseEntity
  Implements IEntity, IStandardAuditEntity

  ''' <summary> User ID. </summary>
  <EntityKey(1)>
  Public Property US As Decimal

  ''' <summary> User ID of who was responsible for updating the record. </summary>
  Public Property WHO As Decimal Implements IStandardAuditEntity.WHO

  ''' <summary> Description of who was responsible for updating the record. </summary>
  Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

  ''' <summary> Type of data edit. </summary>
  ''' <value> The type of data edit. </value>
  Public Property WHAT As String Implements IStandardAuditEntity.WHAT

  ''' <summary> Description of type of data edit. </summary>
  Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

  ''' <summary> Date and time stamp. </summary>
  Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE

  ''' <summary> If text data type has changed, it stores and displays the reason for the change. </summary>
  Public Property WHY As String Implements IStandardAuditEntity.WHY

  ''' <summary> Transaction ID. </summary>
  Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ

  ''' <summary> Consecutive ID of the activity under a specific transaction. </summary>
  Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ

  ''' <summary> Field history details. </summary>
  Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

  ''' <summary> Gets or sets the reqeust language. </summary>
  ''' <value> The reqeust language. </value>
  Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
