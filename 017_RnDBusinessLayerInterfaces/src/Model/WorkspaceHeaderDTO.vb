' Describes a workspace header: its texts, its creator, its identity and version for
' ISupportsVersioning, and its lifecycle and status. Modify rights come from
' HasComputedAllowModify. ID also serves as the versioning object id, and ObjectType is a
' constant, so only ID and ObjectVersion vary per instance for versioning.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations
Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports KellermanSoftware.CompareNetObjects

Namespace Model
	Public Class WorkspaceHeaderDTO
		Inherits HasComputedAllowModify
		Implements IDTOWithLifecycle
		Implements IHasId
		Implements ISupportsVersioning

		<MaxLength(20)>
		Public Property ShortDescription As String
		<MaxLength(80)>
		Public Property Description As String
		<MaxLength(255)>
		Public Property StatusStyle1 As String

		<UserName>
		Public Property CreatedByUsername As String

		<MaxRangeDecimal(12)>
		Public Property CreatedBy As Decimal?

		Public Property ContentNumber As Decimal?

		''' <summary>
		''' One property backs two interface members, so IHasId.ID and ISupportsVersioning.ObjectId
		''' always hold the same value.
		''' </summary>
		Public Property ID As Decimal? Implements IHasId.ID, ISupportsVersioning.ObjectId

		Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion

		''' <summary>
		''' Log History
		''' 0=Keine Historie
		''' 1=Alle
		''' 2=Selektiert
		''' </summary>
		''' <returns></returns>
		Public Property LogHistory As NullableBool

		Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
			Get
				' Every workspace header reports the same fixed object type, 60, whatever its
				' other values.
				Return 60
			End Get
		End Property

		''' <summary>
		''' Lifecycleid
		''' </summary>
		''' <returns></returns>
		<MaxRangeDecimal(12, 0)>
		Public Property LifeCycle As Decimal?

		Public Property Active As NullableBool

		''' <summary>
		''' This hides the base AllowModify. Both get and set pass through IHasAllowModify, which
		''' the base maps to StatusAllowModify. A value set here therefore leaves unchanged the base
		''' field that ComputedAllowModify checks first.
		''' </summary>
		Public Property AllowModify As AllowModify
			Get
				Return CType(Me, IHasAllowModify).AllowModify
			End Get
			Set(value As AllowModify)
				CType(Me, IHasAllowModify).AllowModify = value
			End Set
		End Property

		Public Property StatusDescription As String
		Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
		Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

	End Class
End Namespace
