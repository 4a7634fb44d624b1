Imports RnD.Common.Interfaces
Imports RnD.Model

Namespace ExtensionMethods
	''' <summary>
	''' Extension methods to extend the visual basic functionality at RnD Laboratory(and other bespoke System)
	''' </summary>
	Public Module ExtensionMethods

		''' <summary>
		''' Gets the internal data transfer object.
		''' </summary>
		''' <typeparam name="T">The type of the DTO to retrieve.</typeparam>
		''' <param name="aCustomizationObject">The customization object.</param>
		''' <returns>The internal data transfer object of type <typeparamref name="T"/>.</returns>
		''' <exception cref="Exception">Thrown when the cast to the customization object fails.</exception>
		<System.Runtime.CompilerServices.Extension()>
		Public Function GetInternalDTO(Of T As IBaseDTO)(aCustomizationObject As ICustomizationObject) As T
			' A wrong type or a Nothing argument throws here instead of returning a default value.
			Dim lCustomizationObject = TryCast(aCustomizationObject, BaseCustomisationObject(Of T))
			If Not TypeOf aCustomizationObject Is BaseCustomisationObject(Of T) Then
				Throw New Exception("Customization object cast failed!")
			End If

			Return lCustomizationObject.InternalDTO
		End Function

		''' <summary>
		''' Gets the Initial Data transfer object.
		''' </summary>
		''' <typeparam name="T">The type of the DTO to retrieve.</typeparam>
		''' <param name="aCustomizationObject">The customization object.</param>
		''' <returns>The internal data transfer object of type <typeparamref name="T"/>.</returns>
		''' <exception cref="Exception">Thrown when the cast to the customization object fails.</exception>
		<System.Runtime.CompilerServices.Extension()>
		Public Function GetInitialInternalDTO(Of T As IBaseDTO)(aCustomizationObject As ICustomizationObject) As T
			Dim lCustomizationObject = TryCast(aCustomizationObject, BaseCustomisationObject(Of T))
			If Not TypeOf aCustomizationObject Is BaseCustomisationObject(Of T) Then
				Throw New Exception("Customization object cast failed!")
			End If

			' Returns the initial DTO, not the current InternalDTO.
			Return lCustomizationObject.InitialInternalDTO
		End Function

		<Runtime.CompilerServices.Extension()>
		Friend Function Add(Of T)(ByVal e As IEnumerable(Of T), item As T) As IEnumerable(Of T)
			Dim lItems = New List(Of T)
			lItems.Add(item)
			Return e.Concat(lItems)
		End Function

		<Runtime.CompilerServices.Extension()>
		Friend Function AddRange(Of T)(ByVal e As IEnumerable(Of T), items As IEnumerable(Of T)) As IEnumerable(Of T)
			Return e.Concat(items)
		End Function

	End Module
End Namespace
