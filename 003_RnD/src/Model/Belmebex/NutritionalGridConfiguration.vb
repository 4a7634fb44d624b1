' Pairs an info field definition that must be shown as a parameter profile grid with the
' nutritional data column to read from it. The constructor checks both conditions and fails fast,
' so every instance holds a non-null grid with that display type. A shared helper turns column
' text into the enum for callers building one.
Imports RnD.Common.Enums

Namespace Model.Belmebex
	Public Class NutritionalGridConfiguration
		Public Sub New(aParameterProfileGrid As IInfoFieldDefinition, aValueColumn As NutritionalDataValueColumn)
			If aParameterProfileGrid Is Nothing Then
				Throw New ArgumentNullException(NameOf(aParameterProfileGrid))
			End If

			' Rejects any other display type here, so code using NutritionalGrid can assume the
			' grid layout without checking again.
			If Not aParameterProfileGrid.DisplayType = DisplayType.ParameterProfileGrid Then
				Throw New ArgumentException("The Nutritional Grid must be an Info Field With 'ParameterProfileGrid' Display Type", NameOf(aParameterProfileGrid))
			End If

			Me.mParameterProfileGrid = aParameterProfileGrid
			Me.mValueColumn = aValueColumn
		End Sub

		Private mParameterProfileGrid As IInfoFieldDefinition

		Private mValueColumn As NutritionalDataValueColumn

		Public ReadOnly Property NutritionalGrid As IInfoFieldDefinition
			Get
				Return Me.mParameterProfileGrid
			End Get
		End Property

		Public ReadOnly Property ValueColumn As NutritionalDataValueColumn
			Get
				Return Me.mValueColumn
			End Get
		End Property

		''' <summary>
		''' Returns Nothing for null or empty text and for text that does not parse. Enum.TryParse
		''' here is case-sensitive and also accepts numeric text, which gives the column with that
		''' underlying value.
		''' </summary>
		Public Shared Function ToNutritionalColumn(aColumnString As String) As NutritionalDataValueColumn?
			Dim lColumn As NutritionalDataValueColumn
			If Not String.IsNullOrEmpty(aColumnString) AndAlso [Enum].TryParse(aColumnString, lColumn) Then
				Return lColumn
			End If

			Return Nothing
		End Function
	End Class
End Namespace
