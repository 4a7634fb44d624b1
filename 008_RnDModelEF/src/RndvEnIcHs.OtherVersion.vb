Imports RnD.Common
Imports RnD.Common.History

''' <summary>Represents a history of changes that happened on a 'RndEnBase'.</summary>
Public Class RndvEnIcHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity


    ''' <summary>Gets or sets the ID of the document whose details is changed.</summary>
    ''' <returns></returns>
    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    ''' <summary>
    ''' The key is EN, IC, ICNODE in positions 1 to 3. TR_SEQ and EV_SEQ are not part of it.
    ''' </summary>
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal

    ''' <summary>
    ''' WHO is numeric while WHO_DESCRIPTION is text. Both are required by IStandardAuditEntity, so
    ''' neither can be dropped.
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
	''' TR_SEQ and EV_SEQ come through IBaseHistoryEntity here, while the detail classes take them
	''' from IBaseHistoryDetailEntity and IBaseEventScoped.
	''' </summary>
	Public Property TR_SEQ As Decimal

	Public Property EV_SEQ As Decimal

	''' <summary>Gets or sets the details of the change.</summary>
	''' <returns></returns>
	Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

	''' <summary>
	''' LANG_ID is nullable, so a history row may carry no language. Every other number in this
	''' class is required.
	''' </summary>
	Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#Region "Overrides"

	''' <summary>
	''' Text output comes from the shared helper, not from these properties directly.
	''' </summary>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

#End Region
End Class
