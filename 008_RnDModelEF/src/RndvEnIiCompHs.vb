Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>Represents a history of changes.</summary>
Public Class RndvEnIiCompHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity


    ''' <summary>Gets or sets the ID of the document whose details is changed.</summary>
    ''' <returns></returns>
    <EntityKey(1)>
    Public Property UNIQUE_ID As Decimal    

    ''' <summary>
    ''' UNIQUE_ID alone is the key. WHO and the other audit fields are ordinary columns.
    ''' </summary>
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO

	Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

	Public Property WHAT As String Implements IStandardAuditEntity.WHAT

	Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

	''' <summary>Gets or sets the time when the activity of the change started.</summary>
	''' <returns></returns>
	Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE

    ''' <summary>Gets or sets the reason of the change.</summary>
    ''' <returns></returns>
    Public Property WHY As String Implements IStandardAuditEntity.WHY

    ''' <summary>
    ''' TR_SEQ and EV_SEQ implement IBaseHistoryEntity, like in RndvEnIcHs, rather than the detail
    ''' interfaces.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

	''' <summary>Gets or sets the details of the change.</summary>
	''' <returns></returns>
	Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

	''' <summary>
	''' LANG_ID is the only nullable number here, so a row may have no language set.
	''' </summary>
	Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#Region "Overrides"

	''' <summary>
	''' Text output comes from RnDConnection.GetStringFunction, not from these properties.
	''' </summary>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

#End Region

End Class
