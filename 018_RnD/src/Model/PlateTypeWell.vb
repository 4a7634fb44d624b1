' Wraps a plate type well DTO as a read-only customization object, where each property returns the
' matching internal DTO field without caching or conversion. A well is placed by row and column on
' a plate type given by id and version. It links to a method definition by id, version and
' sequence, and to a sample type by id and version. No property has a setter and CommitChanges is
' empty, so nothing is written back from this class.
Imports RnD.API
Imports RnD.BusinessLayer
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ModelBase
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF
Imports RnD.Services.Logging

Namespace Model
	Public Class PlateTypeWell
		Inherits CustomizationObject(Of PlateTypeWellDTO, RndvPltWell)
		Implements IPlateTypeWell

		Public Sub New(ByVal aPlateTypeWellDTO As PlateTypeWellDTO, ByVal aApi As IAPI)
			MyBase.New(aPlateTypeWellDTO, aApi)
		End Sub

		''' <summary>
		''' Settable flag, default True, implemented against ISynchronizable directly rather than
		''' through IPlateTypeWell.
		''' </summary>
		Public Property DataLayerSyncronizationEnabled As Boolean = True Implements Global.RnD.Model.BaseTypes.ISynchronizable.DataLayerSyncronizationEnabled
		''' <summary>
		''' Non-nullable, unlike the nullable IDs on Enquiry and Scheduler, so the DTO field is
		''' returned as a plain Decimal.
		''' </summary>
		Public ReadOnly Property PlateTypeId As Decimal Implements IPlateTypeWell.PlateTypeId
			Get
				Return InternalDTO.PlateTypeId
			End Get
		End Property
		Public ReadOnly Property PlateTypeVersion As Decimal Implements IPlateTypeWell.PlateTypeVersion
			Get
				Return InternalDTO.PlateTypeVersion
			End Get
		End Property
		''' <summary>
		''' Row and column are returned as stored, with no range or bounds check here.
		''' </summary>
		Public ReadOnly Property RowNumber As Decimal Implements IPlateTypeWell.RowNumber
			Get
				Return InternalDTO.RowNumber
			End Get
		End Property
		Public ReadOnly Property ColumnNumber As Decimal Implements IPlateTypeWell.ColumnNumber
			Get
				Return InternalDTO.ColumnNumber
			End Get
		End Property
		Public ReadOnly Property WellType As Decimal Implements IPlateTypeWell.WellType
			Get
				Return InternalDTO.WellType
			End Get
		End Property
		Public ReadOnly Property Identification As Decimal Implements IPlateTypeWell.Identification
			Get
				Return InternalDTO.Identification
			End Get
		End Property
		Public ReadOnly Property MethodDefinitionId As Decimal Implements IPlateTypeWell.MethodDefinitionId
			Get
				Return InternalDTO.MethodDefinitionId
			End Get
		End Property
		Public ReadOnly Property MethodDefinitionVersion As Decimal Implements IPlateTypeWell.MethodDefinitionVersion
			Get
				Return InternalDTO.MethodDefinitionVersion
			End Get
		End Property
		Public ReadOnly Property MethodSequence As Decimal Implements IPlateTypeWell.MethodSequence
			Get
				Return InternalDTO.MethodSequence
			End Get
		End Property
		Public ReadOnly Property SampleTypeId As Decimal Implements IPlateTypeWell.SampleTypeId
			Get
				Return InternalDTO.SampleTypeId
			End Get
		End Property
		Public ReadOnly Property SampleTypeVersion As Decimal Implements IPlateTypeWell.SampleTypeVersion
			Get
				Return InternalDTO.SampleTypeVersion
			End Get
		End Property
		''' <summary>
		''' The only tri-state value here; every other property is a Decimal.
		''' </summary>
		Public ReadOnly Property FixedPosition As NullableBool Implements IPlateTypeWell.FixedPosition
			Get
				Return InternalDTO.FixedPosition
			End Get
		End Property

		''' <summary>
		''' Empty on purpose in effect: there are no editable fields to commit.
		''' </summary>
		Friend Overrides Sub CommitChanges()
		End Sub

	End Class


End Namespace
