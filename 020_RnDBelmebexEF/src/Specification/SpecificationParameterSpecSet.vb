' Exposes a specification's parameter spec sets by forwarding create, list and update calls to a
' SpecificationPPSG helper, and turns numeric spec limits into formatted strings. The helpers are
' built on first access from this object's session and then reused, so every delegated call goes
' through the same PPSG instance. Listing adds an ascending sort on Sequence to what PPSG returns.
Imports RnD.Belmebex.EF.ParameterSpecSet
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Belmebex.InfoFields
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF

namespace Specification
	Public Class SpecificationParameterSpecSet : Inherits BusinessObject
		Implements ISpecificationParameterSpecSet


#Region "Construction"
		''' <summary>
		''' The session passed to the base class is the one each helper is later built with.
		''' </summary>
		Public Sub New(ByVal aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub
#End Region

#Region "Objects"

		Private _mPPSG As SpecificationPPSG = Nothing
		Private _mParameterSpecSetAssembler As ParameterSpecSetAssembler = Nothing
		Private _mInfoFieldParameterSpecSet As InfoFieldParameterSpecSet

		Private ReadOnly Property InfoFieldDefinitionParameterSpecSet() As InfoFieldParameterSpecSet
			Get
				If _mInfoFieldParameterSpecSet Is Nothing Then
					_mInfoFieldParameterSpecSet = New InfoFieldParameterSpecSet(Session)
				End If
				Return _mInfoFieldParameterSpecSet
			End Get
		End Property

		Protected ReadOnly Property ParameterSpecSetAssembler As ParameterSpecSetAssembler
			Get
				If _mParameterSpecSetAssembler Is Nothing Then
					_mParameterSpecSetAssembler = New ParameterSpecSetAssembler
				End If
				Return _mParameterSpecSetAssembler
			End Get
		End Property

		''' <summary>
		''' Built lazily with Me.Session, so creation, listing and updating all share one instance.
		''' </summary>
		Protected ReadOnly Property PPSG As SpecificationPPSG
			Get
				If _mPPSG Is Nothing Then
					_mPPSG = New SpecificationPPSG(Me.Session)
				End If
				Return _mPPSG
			End Get
		End Property

#End Region

		Friend Sub CreateInfoFieldParameterSpecSet(ByVal aInfoPofileInfoField As RndvIpIe, ByVal aInfoField As SpecificationInfoItemRecord) Implements ISpecificationParameterSpecSet.CreateInfoFieldParameterSpecSet
			PPSG.Create(aInfoPofileInfoField, aInfoField)
		End Sub

		''' <summary>
		''' The specification and version default to Nothing and are forwarded unchanged. Results
		''' are sorted by Sequence before being wrapped with AsQueryable, so callers can add further
		''' query operators.
		''' </summary>
		Public Overridable Function GetAll(ByVal aParameterSpecSetKeys As PPSGGridFullDTO, Optional ByVal aSpecificaton As Decimal? = Nothing, Optional ByVal aSpecificationVersion As Decimal? = Nothing) As IQueryable(Of ParameterPPSGFullDTO) Implements ISpecificationParameterSpecSet.GetAll
			Return PPSG.GetAll(aParameterSpecSetKeys, aSpecificaton, aSpecificationVersion, True).OrderBy(Function(x) x.Sequence).AsQueryable
		End Function

		''' <summary>
		''' Returns PPSG's result as is, after handing it both the new and the old grid plus the
		''' parent info field.
		''' </summary>
		Public Function Update(ByVal aNewParameterSpecSetGrid As PPSGGridFullDTO, ByVal aOldParameterSpecSetGrid As PPSGGridFullDTO, ByVal aParent As InfoFieldDTO) As Boolean Implements ISpecificationParameterSpecSet.Update
			Return PPSG.Update(aNewParameterSpecSetGrid, aOldParameterSpecSetGrid, aParent)
		End Function

		''' <summary>
		''' Every string property is overwritten, and a missing numeric value sets its string to
		''' Nothing. All seven fields use the same format.
		''' </summary>
		Protected Sub FillFormattedProperties(ByVal aSpec As ParameterPPSGSpecificationDTO, ByVal aFormat As String)
			aSpec.StringHighLimit = GetFormattedValue(aSpec.HighLimit, aFormat)
			aSpec.StringHighSpec = GetFormattedValue(aSpec.HighSpec, aFormat)
			aSpec.StringHighDeviation = GetFormattedValue(aSpec.HighDeviation, aFormat)
			aSpec.StringLowLimit = GetFormattedValue(aSpec.LowLimit, aFormat)
			aSpec.StringLowSpec = GetFormattedValue(aSpec.LowSpec, aFormat)
			aSpec.StringLowDeviation = GetFormattedValue(aSpec.LowDeviation, aFormat)
			aSpec.StringTarget = GetFormattedValue(aSpec.Target, aFormat)
		End Sub

		''' <summary>
		''' Convert.ToDecimal throws an OverflowException for NaN, infinity, or a magnitude beyond
		''' Decimal's range. Only StringValue is taken from the formatter's result.
		''' </summary>
		Private Overloads Function GetFormattedValue(ByVal aDouble As Nullable(Of Double), ByVal aFormat As String) As String
			If aDouble.HasValue Then
				Return Me.ValueFormatter.FormatResult(Convert.ToDecimal(aDouble.Value), String.Empty, aFormat).StringValue
			Else
				Return Nothing
			End If
		End Function

	End Class
End namespace
