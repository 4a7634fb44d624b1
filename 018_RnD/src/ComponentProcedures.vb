' Looks up components by short description through the business object factory and turns each
' returned full DTO into a Belmebex component model with its attributes wrapped for the API.
' GetComponent fetches the DTOs and passes them to ComponentMapper, which does the conversion.
Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model

Class ComponentProcedures
	Inherits Procedure
	Implements IComponentProcedures

	Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
		MyBase.New(aBusinessFactorySession)
	End Sub

	Public Function GetComponent(aComponentShortDescription As String) As List(Of Model.Belmebex.Component) Implements IComponentProcedures.GetComponent
		Dim lComponentHeaderDTO = BusinessObjectFactory.Belmebex.Component.GetComponentFullDto(aComponentShortDescription)
		Return ComponentMapper(lComponentHeaderDTO)
	End Function

	''' <summary>
	''' Builds one Belmebex.Component per DTO, in input order. An empty input gives an empty
	''' list.
	''' </summary>
	Public Function ComponentMapper(aListComponentFullDto As List(Of ComponentFullDTO)) As List(Of Model.Belmebex.Component)
		Dim lComponent = New List(Of Model.Belmebex.Component)
		For Each lComponentFullDto In aListComponentFullDto
			' Each attribute DTO becomes an Attribute over EF.RndvAu bound to this procedure's
			' API, with Nothing as the third argument. It is then cast to IAttribute so the list
			' fits the component constructor.
			Dim lAttributeList = lComponentFullDto.Attributes.Select(Function(lAttribute) New Attribute(Of EF.RndvAu)(lAttribute, API, Nothing)).Cast(Of Model.IAttribute).ToList
			Dim Item = New Model.Belmebex.Component(lComponentFullDto.Identifier, lComponentFullDto.ID, lComponentFullDto.ShortDescription, lComponentFullDto.Description _
			, lComponentFullDto.ObjectVersion, lComponentFullDto.Status, lComponentFullDto.Quantity, lComponentFullDto.Sequence, lComponentFullDto.ParentIdentifier, lAttributeList)
			lComponent.Add(Item)
		Next
		Return lComponent

	End Function

End Class
