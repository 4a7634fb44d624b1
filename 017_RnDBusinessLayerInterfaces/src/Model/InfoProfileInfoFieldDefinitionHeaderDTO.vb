Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports System.ComponentModel.DataAnnotations
Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports KellermanSoftware.CompareNetObjects

Namespace Model
	''' <summary>
	''' Definition of one info field within an info profile, with its layout, validation and display
	''' settings; the Full subclass adds nested collections and translations.
	''' </summary>
	Public Class InfoProfileInfoFieldDefinitionHeaderDTO
		Inherits BaseDTO
		Implements IHasPosition
		Implements Interfaces.IDTOWithPositionAndSequence


		''' <summary>
		''' IP, Version, IE and IE_Version are all Required, so validation rejects a definition
		''' where any of them is Nothing.
		''' </summary>
		<System.ComponentModel.DataAnnotations.Required>
		<MaxRangeDecimal(12)>
		Public Property IP As Decimal?

		<System.ComponentModel.DataAnnotations.Required>
		<MaxRangeDecimal(12, 4)>
		Public Property Version As Decimal?

		<System.ComponentModel.DataAnnotations.Required>
		<MaxRangeDecimal(12)>
		Public Property IE As Decimal?

		<System.ComponentModel.DataAnnotations.Required>
		<MaxRangeDecimal(12, 4)>
		Public Property IE_Version As Decimal?

		Public Property Sequence As Decimal? Implements Interfaces.IDTOWithPositionAndSequence.Sequence

		''' <summary>
		''' Position cannot be Nothing and defaults to 0. One value serves both IHasPosition and
		''' IDTOWithPositionAndSequence, while Sequence may be Nothing.
		''' </summary>
		Public Property Position As Decimal Implements IDTOWithPositionAndSequence.Position
		Public Property PositionX As Decimal Implements IHasPosition.PositionX
		Public Property PositionY As Decimal Implements IHasPosition.PositionY

		Public Property IsMandatory As ThreeState
		Public Property IsHidden As ThreeState
		Public Property IsProtected As ThreeState
		Public Property DefaultValueType As DefaultValueType

		''' <summary>
		''' Display Title
		''' </summary>
		''' <returns></returns>
		<MaxLength(40)>
		Public Property DisplayTitle As String

		''' <summary>
		''' Display Title 2
		''' </summary>
		''' <returns></returns>
		<MaxLength(40)>
		Public Property DisplayTitle2 As String

		Public Property DisplayType As DisplayType
		Public Property DisplayRows As Decimal?
		Public Property DisplayLength As Decimal?

		''' <summary>
		''' Wenn bei der IE ein Standard Hinterlegt ist, dann kommt er als hier als Werte
		''' </summary>
		''' <returns></returns>
		Public Property IE_Value As String

		''' <summary>
		''' x = IE_Value verwenden
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		<MaxLength(1)>
		Public Property UseIE As String

		Public Property ValueList As ValueList(Of ValueListBaseDTO)

		''' <summary>
		''' Falls ein DisplayType ein Typ hat, welcher später ein ValueList wird, kann es sein,
		''' Dass eine Sqlstring hinterlegt wurde. Dieser kann evtl. noch Platzhalter enthalten
		''' und kann deshalb nicht als Liste vorliegen.
		''' </summary>
		''' <returns></returns>
		Public Property SqlValue As String

		Public Property SpinInformation As SpinSpecificInformationDTO

		''' <summary>
		''' Create compatibility with node definition
		''' </summary>
		''' <returns></returns>
		Public Property UseCurrentVersion As Boolean

		<MaxLength(40)>
		Public Property Format As String

		<MaxLength(20)>
		Public Property ShortDescription As String

		<MaxLength(24)>
		Public Property Identifier As String

		<MaxLength(50)>
		Public Property RadioButtonGroup As String

		Public Property SpreadSheet As SpreadSheetDTO

		''' <summary>
		''' 0 = No
		''' 1 = Yes
		''' </summary>
		''' <returns></returns>
		Public Property CommentRequired As NullableBool

		Public Property CalculationFormula As String

		Public Overrides Function GetIdentifier() As String
			' A Nothing part prints as blank. For example, IP 5, Sequence Nothing and IE 7 give
			' "IP: 5 Sequence:  IE: 7."
			Return String.Format("IP: {0} Sequence: {1} IE: {2}.", IP, Sequence, IE)
		End Function

		''' <summary>
		''' Possible to Right align content of a cell
		''' </summary>
		''' <returns></returns>
		Public Property Align As String


		Public Property DocumentHeaders As List(Of DocumentHeaderDTO)

	End Class
End Namespace
