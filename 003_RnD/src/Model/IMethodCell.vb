Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces

Namespace Model
	''' <summary>
	''' Each cell carries nullable Decimal keys named Sample, ParameterGroup, Parameter and Method,
	''' each with a matching Node key. Any of them may be Nothing.
	''' </summary>
	Public Interface IMethodCell
		Inherits IStandardCustomizationObject, ICustomizationObjectHasValues, IHasValueList, ISynchronizable, ICustomizationObjectWithTranslations, IHasSpreadSheet

		ReadOnly Property Sample As Decimal?
		ReadOnly Property ParameterGroup As Decimal?
		ReadOnly Property ParameterGroupNode As Decimal?
		ReadOnly Property Parameter As Decimal?
		ReadOnly Property ParameterNode As Decimal?
		ReadOnly Property Method As Decimal?
		ReadOnly Property MethodNode As Decimal?
		ReadOnly Property Cell As Decimal?
		ReadOnly Property Reanalysis As Decimal?
		ReadOnly Property InputType As InputType
		ReadOnly Property SaveType As SaveType
		ReadOnly Property ValueR As Double?
		''' <summary>
		''' IsInput and IsOutput are separate Booleans, so the type allows a cell to be both or
		''' neither.
		''' </summary>
		ReadOnly Property IsInput As Boolean
		ReadOnly Property IsOutput As Boolean

		'Input Property
		ReadOnly Property InputParameterProfile As Decimal?
		''' <summary>
		''' Each input reference below is an ID paired with a version. Set or compare both together.
		''' </summary>
		ReadOnly Property InputParameterProfileVersion As Decimal?
		ReadOnly Property InputParameterDefinition As Decimal?
		ReadOnly Property InputParameterDefinitionVersion As Decimal?
		ReadOnly Property InputMethodDefinition As Decimal?
		ReadOnly Property InputMethodDefinitionVersion As Decimal?
		''' <summary>
		''' InputSource and SaveId are strings, unlike the Decimal? keys beside them.
		''' </summary>
		ReadOnly Property InputSource As String

		'Output Property
		ReadOnly Property SaveParameterProfile As Decimal?
		ReadOnly Property SaveParameterProfileVersion As Decimal?
		ReadOnly Property SaveParameterDefinition As Decimal?
		ReadOnly Property SaveParameterDefinitionVersion As Decimal?
		ReadOnly Property SaveMethodDefinition As Decimal?
		ReadOnly Property SaveMethodDefinitionVersion As Decimal?
		ReadOnly Property SaveId As String

		Property ShortDescription As String
		Property CellNode As Decimal?
		''' <summary>
		''' A method cell may be created from an audit parameter with an empty value. In this case, an empty title is displayed until a value is assigned or the DisplayTitle is explicitly changed by the user.
		''' </summary>
		''' <value>The variable title of the parameter at the time the cell was created.</value>
		''' <returns>The title of the parameter at the time the cell was created.</returns>
		''' <remarks>Unlike ShortDescription this value is always fix, e.g. to display meaningful values in the spread sheet even if the underlying parameter definition has changed.</remarks>
		Property DisplayTitle As String
		Property CellType As CellType
		''' <summary>
		''' Position and window size are non-nullable Decimals, so an implementation must always
		''' supply a value.
		''' </summary>
		Property PositionX As Decimal
		Property PositionY As Decimal
		Property Align As String
		Property WinSizeX As Decimal
		Property WinSizeY As Decimal
		''' <summary>
		''' True if this cell is always protected and cannot be set to writable by the user
		''' </summary>
		''' <value>A three state is used to allow an inheritance from a parameter definition.</value>
		''' <returns>True if this cell is always protected and cannot be set to writable by the user</returns>
		''' <remarks>Even if IsProtected is set to not, you may still find read only cells because of the rights settings</remarks>
		Property IsProtected As ThreeState
		''' <summary>
		''' IsMandatory and IsHidden use ThreeState like IsProtected, so the same third state for
		''' inheritance from the parameter definition is available here.
		''' </summary>
		Property IsMandatory As ThreeState
		Property IsHidden As ThreeState
		Property CalculationFormula As String
		ReadOnly Property CommentRequired As NullableBool
		ReadOnly Property PostActionFunction As String
		ReadOnly Property Version As Decimal?
		ReadOnly Property RadioButtonGroup As String

		''' <summary>
		''' The float, string and raw values are passed separately and each may be Nothing. VB
		''' compiles optional defaults into the caller, so changing a default needs callers rebuilt.
		''' </summary>
		Sub SaveValue(aFloatValue As Double?, aStringValue As String, aRawValue As Double?, Optional aFormat As String = "", Optional aUnit As String = "", Optional aSkipFormatting As Boolean = False)
	End Interface
End Namespace
