Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>Represents a detail of a history of changes.</summary>
Public Class RndvEnIiCompAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

  
    ''' <summary>
    ''' UNIQUE_ID is nullable and not a key here. RndvEnIiCompHs makes it non-nullable and its only
    ''' key.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal?
    ''' <summary>
    ''' AU takes key position 2, and no property in this class is marked position 1.
    ''' </summary>
    <EntityKey(2)>
    Public Property AU As Decimal
    ''' <summary>
    ''' AUSEQ is an ordinary column, not a key part.
    ''' </summary>
    Public Property AUSEQ As Decimal

	''' <summary>Gets or sets the ID of the log holding this detail.</summary>
	''' <returns></returns>
	Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

	''' <summary>Gets or sets the ID of the event triggered this change.</summary>
	''' <returns></returns>
	Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

	''' <summary>Gets or sets the name of the changed property of the <see cref='RnD.Common.Entities.Units.IUnit'/>.</summary>
	''' <returns></returns>
	Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY

	''' <summary>Gets or sets the value of the changed property before the change.</summary>
	''' <returns></returns>
	Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

	''' <summary>Gets or sets the value of the changed property after the change.</summary>
	''' <returns></returns>
	Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#Region "Overrides"

    ''' <summary>
    ''' Formatting is delegated to the same helper the other entities use.
    ''' </summary>
    Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

#End Region

End Class
