Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History

''' <summary>Represents a detail of a history of changes that happened on <see cref='RndEnBase'/>.</summary>
Public Class RndvEnIcAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity


    ''' <summary>Gets or sets the ID of the entity those changes this detail holds.</summary>
    ''' <returns></returns>
    <Attributes.EntityKey(1)>
    Public Property EN As Decimal

    ''' <summary>Gets or sets the ID of the containing folder.</summary>
    ''' <returns></returns>
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal

    ''' <summary>
    ''' As in RndvEnIcHsDetails, IC and ICNODE carry an EntityKey here, so EN is not the only key
    ''' part this class declares.
    ''' </summary>
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal

	''' <summary>
	''' AU is part of the key.
	''' </summary>
	<Attributes.EntityKey(4)>
	Public Property AU As Decimal

	''' <summary>
	''' AUSEQ is a key part as well, so rows sharing one EN are told apart by the key this
	''' class declares.
	''' </summary>
	<Attributes.EntityKey(5)>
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
	''' Formatting is delegated to RnDConnection.GetStringFunction, which all six entities here call
	''' the same way. Change text output there, not per class.
	''' </summary>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

#End Region

End Class
