' Turns a numeric result, its entered text, or both into a FormattedValueDTO holding display text,
' decimal value and validity, driven by a format string whose first character (or a
' fixed-length-text description prefix) selects the format type and whose remainder holds its
' parameters. FormatResult is the hub: it trims the text, captures a leading comparison marker
' such as "<" or "±", dispatches by type to the numeric, significance, rounding, lookup or
' variable formatters, truncates fixed-length text, and parses text-only input back into a
' decimal. FormatVariable and ConvertStringToDecimal call FormatResult again with a resolved
' format. Lookup and range tables are read from the session context, with lookup results cached
' per instance.
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.Model.EF

Namespace Common
	Public Class ValueFormatter
		Inherits SessionObject
		Implements IValueFormatter
		''' <summary>
		''' Always the invariant ".", so separators inside format strings are located the same way
		''' whatever the display culture is.
		''' </summary>
		Private Shared ReadOnly sDecimalSeparator As String = Globalization.NumberFormatInfo.InvariantInfo.NumberDecimalSeparator
		Private Shared ReadOnly sCulture As Globalization.CultureInfo = CustomConstants.Culture

		''' <summary>
		''' Captures the whole leading run of non-digits; callers use it only when that run equals
		''' one entry of SPECIAL_CHARACTERS, so "&lt;5" yields "&lt;" but "&lt; 5" yields "&lt; "
		''' and is ignored, and a minus sign is never treated as a marker.
		''' </summary>
		Private ReadOnly mPrefixRegEx As New Regex("^\D+")
		''' <summary>
		''' Double markers are listed separately because the prefix match takes the entire non-digit
		''' run, so "&lt;&lt;" would never equal "&lt;".
		''' </summary>
		Private Shared ReadOnly SPECIAL_CHARACTERS As String() = New String() {"<", "<<", ">", ">>", "=", "~", "±"}
		Private mPossibleSuffixes As List(Of String)
		''' <summary>
		''' Keyed by lookup name and numeric value through the comparer below; entries live as long
		''' as this instance, and a miss (Nothing) is cached too, so the same pair is not queried
		''' again.
		''' </summary>
		Private ReadOnly mLookUpCache As New Dictionary(Of ValueLookupHelper, String)(New ValueLookupComparer)

		''' <summary>
		''' Cache key for FormatLookup; it has no equality of its own, which is why the dictionary
		''' needs ValueLookupComparer.
		''' </summary>
		Private Class ValueLookupHelper
			Public Property Name As String
			Public Property Value As Decimal?
		End Class

		Private Class ValueLookupComparer
			Implements IEqualityComparer(Of ValueLookupHelper)

			''' <summary>
			''' Names compare ordinally and values through Object.Equals, so two keys with a null
			''' value and the same name are equal.
			''' </summary>
			Public Overloads Function Equals(aX As ValueLookupHelper, aY As ValueLookupHelper) As Boolean Implements IEqualityComparer(Of ValueLookupHelper).Equals
				If String.Equals(aX.Name, aY.Name) Then
					Return Object.Equals(aX.Value, aY.Value)
				End If
				Return False
			End Function

			Public Overloads Function GetHashCode(aObj As ValueLookupHelper) As Integer Implements IEqualityComparer(Of ValueLookupHelper).GetHashCode
				' Hashes the name and value rendered as one string in the custom culture.
				Return String.Format(CustomConstants.Culture, "{0}{1}", aObj.Name, aObj.Value).GetHashCode()
			End Function
		End Class

		Friend Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		''' <summary>
		''' Built on first access from four configured limit markers; the list order matters because
		''' TrimSpecialCharacters strips only the first marker it finds.
		''' </summary>
		Public ReadOnly Property PossibleSuffixes As List(Of String)
			Get
				If mPossibleSuffixes Is Nothing Then
					mPossibleSuffixes = New List(Of String)
					mPossibleSuffixes.Add(SystemConfiguration.LowDetectionLimit)
					mPossibleSuffixes.Add(SystemConfiguration.LowDeterminationLimit)
					mPossibleSuffixes.Add(SystemConfiguration.HighDeterminationLimit)
					mPossibleSuffixes.Add(SystemConfiguration.HighDetectionLimit)

				End If
				Return mPossibleSuffixes
			End Get
		End Property

		''' <summary>
		''' Formats the result.
		''' </summary>
		''' <param name="aValue">The value.</param>
		''' <param name="aTextValue">The text value.</param>
		''' <param name="aFormat">A format string to use to format the result (the default LorriVio formatting is used if absent)</param>
		Public Function FormatResult(aValue As Decimal?, aTextValue As String, aFormat As String) As FormattedValueDTO Implements IValueFormatter.FormatResult
			Dim lFormat As String
			Dim lFormatType As Format
			Dim lFormatValue As String
			Dim lPrefixFromFormat As String = String.Empty
			Dim lPrefixFromTextValue As String = ""

			' An empty format, or the literal text "null", falls back to the configured default
			' format.
			lFormat = If(String.IsNullOrEmpty(aFormat) OrElse aFormat = "null", SystemConfiguration.DefaultFormat, aFormat)

			' Non-localizable fixed-length text is recognised by its full description prefix and
			' the rest is the length; every other format is one type character followed by
			' parameters.
			If lFormat.StartsWith(Format.NonLocalizableFixedLengthText.GetDescription) Then
				lFormatType = Format.NonLocalizableFixedLengthText
				lFormatValue = lFormat.Substring(lFormatType.GetDescription.Length)
			Else
				lFormatType = ConversionFunctions.ConvertFormat(lFormat.Substring(0, 1))
				lFormatValue = lFormat.Substring(1)

				' For AsIs the parameters become the spec later handed to InternalFormat, and
				' lFormatValue is set to "0" because it is not used for this type.
				If lFormatType = Format.AsIs Then
					lPrefixFromFormat = lFormatValue
					lFormatValue = "0"
				End If
			End If

			Dim lResult As New FormattedValueDTO

			' Fixed-length text keeps its spaces because they count toward the length, and lookup
			' text is kept as entered because it must match stored strings.
			If lFormatType <> Format.FixedLengthText AndAlso Not aTextValue Is Nothing AndAlso lFormatType <> Format.Lookup Then
				aTextValue = aTextValue.Trim()
			End If

			' Nothing to format: a valid, empty result is returned.
			If aValue Is Nothing AndAlso String.IsNullOrEmpty(aTextValue) Then
				lResult.IsValid = True
				Return lResult
			End If

			lResult.IsValid = True
			lResult.DecimalValue = aValue
			lResult.StringValue = If(String.IsNullOrEmpty(aTextValue), String.Empty, aTextValue)
			' Finds a leading comparison marker in the text so it can be put back in front of the
			' formatted number; "<0.5" keeps "<".
			Dim lSuffix = mPrefixRegEx.Match(lResult.StringValue.Trim())

			If lSuffix.Success AndAlso SPECIAL_CHARACTERS.Contains(lSuffix.Value) Then
				lPrefixFromTextValue = lSuffix.Value
			End If

			If aValue IsNot Nothing Then
				Select Case lFormatType
					Case Format.AsIs
						' AsIs shows the raw value, but the stored decimal is the value formatted
						' with the spec and read back through Val, so DecimalValue carries the
						' spec's rounding.
						lResult.StringValue = aValue.Value.ToString(sCulture)
						lResult.DecimalValue = (Convert.ToDecimal(Val(InternalFormat(lFormatType, lPrefixFromFormat, aValue.Value)), Globalization.CultureInfo.InvariantCulture))
					Case Format.Float, Format.Exponential
						lResult.StringValue = InternalFormat(lFormatType, lFormatValue, aValue.Value)
					Case Format.Integer
						lResult.StringValue = InternalFormat(lFormatType, lFormatValue, aValue.Value)
						' The stored decimal is rounded too, away from zero: 2.5 becomes 3 and
						' -2.5 becomes -3.
						lResult.DecimalValue = Math.Round(aValue.Value, MidpointRounding.AwayFromZero)
					Case Format.Numeric
						lResult.StringValue = FormatNumeric(lFormatValue, aValue.Value)
					Case Format.Significance
						lResult.StringValue = FormatSignificance(lFormatValue, aValue.Value)
					Case Format.Round
						lResult.StringValue = FormatRound(lFormatValue, aValue.Value)
					Case Format.Lookup
						' Lookup and Variable replace the whole result, so validity and
						' DecimalValue come from those helpers.
						lResult = FormatLookup(aValue, lFormatValue)
					Case Format.Variable
						lResult = FormatVariable(lFormatValue, aValue.Value)
					Case Else
						lResult.StringValue = aValue.Value.ToString(sCulture)
				End Select
			End If

			' Truncation applies whether the text came from the caller or from a formatter above.
			If lFormatType.Equals(Format.FixedLengthText) OrElse lFormatType.Equals(Format.NonLocalizableFixedLengthText) Then
				If Not String.IsNullOrWhiteSpace(lResult.StringValue) Then
					Dim lLength As Integer
					Dim lPrefixLen = 0

					' A length longer than the text leaves it whole; otherwise a leading marker is
					' not counted, so length 3 on "<12345" gives lLength min(3 + 1, 6) = 4 and the
					' text "<123".
					If (CInt(Val(lFormatValue)) > lResult.StringValue.Length) Then
						lLength = lResult.StringValue.Length
					Else
						lLength = CInt(Val(lFormatValue))

						Dim lPrefix = mPrefixRegEx.Match(lResult.StringValue.Trim()).Value

						If SPECIAL_CHARACTERS.Contains(lPrefix) Then
							lPrefixLen = lPrefix.Length
							lLength = Math.Min(lLength + lPrefixLen, lResult.StringValue.Length)
						End If
					End If

					' When the length would keep only the marker or nothing, the text is left
					' unchanged; length 0 on "<5" gives lLength 1, which is not greater than the
					' prefix length 1.
					If lLength > lPrefixLen Then
						lResult.StringValue = lResult.StringValue.Substring(0, lLength)
					End If
				End If
			End If

			' Text-only input is parsed back into a decimal; the text still carries its own
			' marker, so none is added here.
			If aValue Is Nothing Then
				lResult = ConvertStringToDecimal(aValue, lResult.StringValue, lFormatType, lFormatValue)
			Else
				' Numeric formatters return a bare number, so the captured marker is re-attached;
				' a lookup string replaces the number entirely and gets none.
				If Not lFormatType.Equals(Format.Lookup) AndAlso Not String.IsNullOrWhiteSpace(lPrefixFromTextValue) AndAlso SPECIAL_CHARACTERS.Contains(lPrefixFromTextValue) Then
					lResult.StringValue = $"{lPrefixFromTextValue}{lResult.StringValue}"
				End If
				lResult.RawValue = lResult.DecimalValue
			End If

			Return lResult
		End Function

		''' <summary>
		''' Formats the result.
		''' </summary>
		''' <param name="aTextValue">The text value.</param>
		''' <param name="aValue">The value.</param>
		Friend Function FormatInfoFieldResult(aId As Decimal, aTextValue As String, aValue As Decimal?) As FormattedValueDTO Implements IValueFormatter.FormatInfoFieldResult
			' Resolves the info field by id and formats with its stored FORMAT; an unknown id
			' raises a BusinessException whose translated message includes the text value.
			Dim lInfoFieldDefinition =
					Session.Context.RndvIe.FirstOrDefault(Function(infoF) infoF.IE = aId)

			If lInfoFieldDefinition Is Nothing Then
				Throw New BusinessException(String.Format(GetTranslatedException("InfoFieldDescNotFound"), aTextValue))
			End If

			Return FormatResult(aValue, aTextValue, lInfoFieldDefinition.FORMAT)
		End Function

		''' <summary>
		''' Returns every row of one lookup table mapped to DTOs, or an empty list when the name
		''' matches no rows.
		''' </summary>
		Friend Function GetLookUpValues(aLookUp As String) As ValueList(Of LookUpDTO) Implements IValueFormatter.GetLookUpValues
			Dim lLookUpResult As New ValueList(Of LookUpDTO)
			Dim lLookUpRDTO As LookUpDTO
			Dim lLookUpDTO As List(Of RndvLu) = (From lU In Session.Context.RndvLu Where lU.LU = aLookUp).ToList()

			For Each lLookUp In lLookUpDTO
				lLookUpRDTO = New LookUpDTO
				CustomMapper.Map(lLookUp, lLookUpRDTO)
				lLookUpResult.Add(lLookUpRDTO)
			Next

			Return lLookUpResult
		End Function

		''' <summary>
		''' Same mapping as the overload above, but across all rows of every lookup table.
		''' </summary>
		Public Function GetLookUpValues() As ValueList(Of LookUpDTO) Implements IValueFormatter.GetLookUpValues
			Dim lLookUpResult As New ValueList(Of LookUpDTO)
			Dim lLookUpRDTO As LookUpDTO
			Dim lLookUpList As List(Of RndvLu)

			lLookUpList = Session.Context.RndvLu.ToList()

			For Each lLookUp In lLookUpList
				lLookUpRDTO = New LookUpDTO
				CustomMapper.Map(lLookUp, lLookUpRDTO)
				lLookUpResult.Add(lLookUpRDTO)
			Next

			Return lLookUpResult
		End Function

		''' <summary>
		''' Exposes ConvertToDecimal publicly; on a failed parse aDecimalValue keeps whatever the
		''' caller passed in.
		''' </summary>
		Public Function ConvertStringValueToDecimal(aStringValue As String, ByRef aDecimalValue As Decimal?) As Boolean

			Return ConvertToDecimal(aStringValue, aDecimalValue)
		End Function

		''' <summary>
		''' Maps a numeric value to its stored lookup text, defaulting to the table named "L", the
		''' same default ConvertStringToDecimal uses for the reverse direction.
		''' </summary>
		Private Function FormatLookup(aValue As Decimal?, aLookupName As String) As FormattedValueDTO
			Dim lResult As New FormattedValueDTO
			lResult.IsValid = True
			lResult.DecimalValue = aValue

			If String.IsNullOrEmpty(aLookupName) Then
				aLookupName = "L"
			End If

			Dim lValue As New ValueLookupHelper With {.Name = aLookupName, .Value = aValue}

			' Queried only on the first request for this name and value pair; later calls read the
			' cache, including a cached miss.
			If Not mLookUpCache.ContainsKey(lValue) Then
				mLookUpCache.Add(lValue,
								 (From lU In Session.Context.RndvLu Where lU.LU = aLookupName AndAlso lU.NUM_VAL = aValue Select lU.STRING_VAL) _
										 .FirstOrDefault())
			End If

			Dim lResultValueString = mLookUpCache(lValue)
			' No mapping, or an empty one, shows the number itself and marks the result invalid
			' while keeping DecimalValue.
			If String.IsNullOrEmpty(lResultValueString) Then
				lResultValueString = aValue.Value.ToString(sCulture)
				lResult.IsValid = False
				lResult.ValidationMessage = $"No corresponding look-up value were found for '{aValue.ToString()}'."
			End If
			lResult.StringValue = lResultValueString

			Return lResult
		End Function

		''' <summary>
		''' Acts only when no decimal was supplied and the format is not fixed-length text;
		''' otherwise the text and value come back as given with RawValue filled.
		''' </summary>
		Private Function ConvertStringToDecimal(aValue As Decimal?, aTextValue As String, aFormatType As Format, aFormatValue As String) As FormattedValueDTO
			Dim lLookupValue As Double?
			Dim lResult As New FormattedValueDTO
			lResult.DecimalValue = aValue
			lResult.StringValue = aTextValue
			lResult.IsValid = True

			If aValue Is Nothing AndAlso aFormatType <> Format.FixedLengthText AndAlso aFormatType <> Format.NonLocalizableFixedLengthText Then
				If aFormatType = Format.Lookup Then
					If String.IsNullOrEmpty(aFormatValue) Then
						aFormatValue = "L"
					End If
					' Lookup format maps text to a number through the session cache first; only a
					' miss falls back to plain numeric parsing.
					lLookupValue = Session.Cache.GetOrAddLu(aFormatValue, aTextValue, Session.Context)

					If lLookupValue IsNot Nothing AndAlso lLookupValue.HasValue Then
						' A Double outside the Decimal range becomes zero instead of raising an
						' overflow exception.
						lResult.DecimalValue = If(lLookupValue > Decimal.MaxValue OrElse lLookupValue < Decimal.MinValue, Decimal.Zero, Convert.ToDecimal(lLookupValue, sCulture))
					Else
						' When this parse also fails the result stays valid, with DecimalValue
						' left null.
						ConvertToDecimal(aTextValue, lResult.DecimalValue)
					End If

				ElseIf Not ConvertToDecimal(aTextValue, lResult.DecimalValue) Then
					' Markers and configured limit suffixes are removed so the text can match the
					' stored lookup strings.
					Dim lLookupText As String = TrimSpecialCharacters(aTextValue)

					lLookupValue =
						(From lU In Session.Context.RndvLu Where lU.LU = aFormatValue AndAlso lU.STRING_VAL = lLookupText Order By lU.STRING_VAL Select lU.NUM_VAL).
							FirstOrDefault()

					If lLookupValue IsNot Nothing AndAlso lLookupValue.HasValue Then
						lResult.DecimalValue = If(lLookupValue > Decimal.MaxValue OrElse lLookupValue < Decimal.MinValue, Decimal.Zero, Convert.ToDecimal(lLookupValue, sCulture))
					Else
						lResult.IsValid = False

						' Unmatched text is cleared unless it contains one of the four literal
						' tokens checked here, in which case it is kept as entered.
						If Not aTextValue.Contains("LDtrm") AndAlso Not aTextValue.Contains("LDtct") AndAlso
							 Not aTextValue.Contains("HDtrm") AndAlso Not aTextValue.Contains("HDtct") Then
							lResult.StringValue = String.Empty
						End If
					End If

				Else
					' Rebuilds the format string from the type description and parameters and
					' formats the parsed number with it through FormatResult, then swaps the
					' number's text inside the original, so surrounding markers stay; when the
					' parsed number's text is not found verbatim in the input, the text is left as
					' entered.
					Dim lSuffix As String = FormatResult(lResult.DecimalValue.Value, String.Empty, String.Format(sCulture, "{0}{1}", aFormatType.GetDescription(), aFormatValue)).StringValue
					lResult.StringValue = lResult.StringValue.Replace(lResult.DecimalValue.Value.ToString(sCulture), lSuffix.ToString(sCulture))
				End If
			End If

			lResult.RawValue = lResult.DecimalValue

			Return lResult
		End Function

		''' <summary>
		''' Picks the first range row in SEQ order that contains the value and formats with that
		''' row's format. "]" on a minimum excludes it and "[" includes it, while on a maximum "]"
		''' includes and "[" excludes; a null bound is open. With min 0 "]" and max 10 "]", 0 is
		''' skipped and 10 matches. Any other boundary character on a non-null bound skips the row.
		''' </summary>
		Private Function FormatVariable(aVariableFormatName As String, aValue As Decimal) As FormattedValueDTO
			Dim lResult As New FormattedValueDTO
			Dim lFormattedValueFromFormat As String = String.Empty
			Dim lVariableFormats = (From lVf In Session.Context.RndvVFormat Where lVf.RANGE_NAME = aVariableFormatName).
				OrderBy(Function(lVf) lVf.SEQ).ToList()
			Dim lMin As Double?
			Dim lMax As Double?

			lResult.DecimalValue = aValue

			' With no rows for this name, the variable format string itself is kept, which the
			' check below rejects.
			If Not lVariableFormats.Any() Then
				lFormattedValueFromFormat = String.Format(sCulture, "{0}{1}", Format.Variable.GetDescription(), aVariableFormatName)
			End If

			For Each lVariable In lVariableFormats
				lMin = lVariable.RANGE_MIN
				lMax = lVariable.RANGE_MAX

				If lMin IsNot Nothing Then
					If lVariable.RANGE_MIN_BOUNDARY = "]" Then
						If Convert.ToDouble(aValue) <= lMin.Value Then

							Continue For
						End If
					ElseIf lVariable.RANGE_MIN_BOUNDARY = "[" Then
						If Convert.ToDouble(aValue) < lMin.Value Then
							Continue For
						End If
					Else
						Continue For
					End If
				End If

				If lMax IsNot Nothing Then
					If lVariable.RANGE_MAX_BOUNDARY = "]" Then
						If Convert.ToDouble(aValue) > lMax.Value Then
							Continue For
						End If
					ElseIf lVariable.RANGE_MAX_BOUNDARY = "[" Then
						If Convert.ToDouble(aValue) >= lMax.Value Then
							Continue For
						End If
					Else
						Continue For
					End If
				End If

				lFormattedValueFromFormat = lVariable.FORMAT
				Exit For
			Next

			' A row whose format is itself a variable format is not passed back to FormatResult,
			' which would route straight back here.
			If Not String.IsNullOrEmpty(lFormattedValueFromFormat) AndAlso ConversionFunctions.ConvertFormat(lFormattedValueFromFormat.Substring(0, 1)) <> Format.Variable Then
				lResult = FormatResult(aValue, String.Empty, lFormattedValueFromFormat)
			Else
				' No usable range: the value is shown in the culture's default text.
				lResult.StringValue = aValue.ToString(sCulture)
			End If

			Return lResult
		End Function

		''' <summary>
		''' Formats through a FormattedNumber spec (width, precision, justify, zero-pad and sign
		''' flags). Types outside the listed six, such as Round or Lookup, and negative precisions
		''' raise FormatNotSupported.
		''' </summary>
		Private Shared Function InternalFormat(aFormatType As Format, aFormat As String, aDecimalValue As Decimal) As String
			Select Case aFormatType
				Case Format.Float, Format.AsIs, Format.Integer, Format.Exponential, Format.Significance, Format.Numeric
					' supported implicitly
					Exit Select
				Case Else
					Throw New BusinessException("Unsupported type", BusinessError.FormatNotSupported)
			End Select
			Dim lResult As String

			Dim lFormatSpecifier As New FormattedNumber(aFormatType, aFormat, False)

			If lFormatSpecifier.Precision IsNot Nothing _
					 AndAlso lFormatSpecifier.Precision.Value < 0 Then
				Throw New BusinessException("Negative precisions are not supported", _
																		BusinessError.FormatNotSupported)
			End If

			If aFormatType = Format.Integer Then
				lResult = FormatInteger(lFormatSpecifier, aDecimalValue)
			Else
				' Precision defaults to 6, a spec with a separator but no precision means 0, and
				' an explicit precision wins; 2.345 at precision 2 rounds away from zero to 2.35.
				Dim lPrecision As Integer = 6
				If lFormatSpecifier.ContainsDecimalSeparator AndAlso lFormatSpecifier.Precision Is Nothing Then
					lPrecision = 0
				End If
				If lFormatSpecifier.Precision IsNot Nothing Then
					lPrecision = lFormatSpecifier.Precision.Value
				End If

				If aFormatType = Format.Float OrElse aFormatType = Format.AsIs OrElse aFormatType = Format.Significance OrElse aFormatType = Format.Numeric Then
					lResult = Decimal.Round(aDecimalValue, lPrecision, MidpointRounding.AwayFromZero).ToString($"F{lPrecision.ToString(sCulture)}", sCulture)
				Else
					' Exponential is the only type that reaches this branch, using the "e"
					' specifier with the chosen number of mantissa decimals.
					lResult = String.Format(sCulture, $"{{0:e{lPrecision.ToString(sCulture)}}}", aDecimalValue)
				End If

				lResult = ApplyFlags(lFormatSpecifier, aDecimalValue, lResult)
			End If

			' Output longer than a non-zero width is replaced by that many "#", so width 4 turns
			' "12345.6" into "####"; width 0 means unlimited.
			If lResult.Length > lFormatSpecifier.Width AndAlso lFormatSpecifier.Width <> 0 Then
				lResult = "#".ToString(sCulture).PadRight(lFormatSpecifier.Width, CType("#", Char))
			End If

			Return lResult
		End Function

		''' <summary>
		''' The format digits with the separator removed form the rounding base, and the digits
		''' after the separator set the decimals. "10" rounds 123 to 120; "0.5" gives base 5 with
		''' one decimal, so 1.3 / 5 = 0.26, rounded 0.3, times 5 gives "1.5". A zero base is treated
		''' as 1.
		''' </summary>
		Private Shared Function FormatRound(aFormat As String, aValue As Decimal) As String
			Dim lDecimalSeparatorPosition As Integer = aFormat.IndexOf(sDecimalSeparator, StringComparison.Ordinal)
			Dim lRoundingBase As Decimal

			If Not Decimal.TryParse(aFormat.Replace(sDecimalSeparator, String.Empty), lRoundingBase) Then
				Throw New BusinessException(BusinessError.FormatNotSupported)
			End If

			If lRoundingBase = 0 Then
				lRoundingBase = 1
			End If

			Dim lPrecision As Integer = 0

			If lDecimalSeparatorPosition <> -1 Then
				lPrecision = aFormat.Substring(lDecimalSeparatorPosition + 1).Trim().Length
			End If

			Dim lRoundedNumber As Decimal = Math.Round(aValue / lRoundingBase, lPrecision, MidpointRounding.AwayFromZero) * lRoundingBase

			Return lRoundedNumber.ToString($"F{lPrecision.ToString(sCulture)}", sCulture)
		End Function

		''' <summary>
		''' Rounds to N significant digits, N being the format with its "." removed (".3" gives 3);
		''' a format without "." returns empty and zero returns "0". For 1234.5 at 3 digits the
		''' magnitude is 3 - 3 + 1 = 1, so 123.45 rounds half up to 123 and scales back to 1230.
		''' </summary>
		Private Shared Function FormatSignificance(aFormat As String, aValue As Decimal) As String
			Dim lResult As String
			Dim lPrecision As Decimal = 0
			Dim lValue As Decimal = Math.Abs(aValue)

			If lValue = 0 Then
				Return "0"
			End If

			If aFormat.Contains(".") Then
				aFormat = aFormat.Replace(".", String.Empty)
			Else
				Return String.Empty
			End If

			If String.IsNullOrWhiteSpace(aFormat) Then
				Return String.Empty
			End If

			If Not Decimal.TryParse(aFormat.ToString(), lPrecision) Then

				Throw New BusinessException("Could not detect precision from the format type!")
			End If

			Dim lSign As Integer = If(aValue < 0, -1, 1)
			Dim lWholeMagnitude As Double

			If lValue >= 1 Then
				lWholeMagnitude = Math.Floor(Math.Abs(Math.Log10(Convert.ToDouble(lValue)))) - Convert.ToDouble(lPrecision) + 1.0
			Else
				' Below 1 the exponent is the negated floor of |log10| plus N: 0.012345 at 2
				' digits gives -floor(1.908 + 2) = -3, so 12.345 rounds to 12 and scales back to
				' 0.012.
				lWholeMagnitude = -Math.Floor(Math.Abs(Math.Log10(Convert.ToDouble(lValue))) + Convert.ToDouble(lPrecision))
			End If

			lValue = Convert.ToDecimal(Convert.ToDouble(lValue) / Math.Pow(10.0, lWholeMagnitude), Globalization.CultureInfo.InvariantCulture)

			lValue = Convert.ToDecimal(Math.Floor(Convert.ToDouble(lValue) + 0.5), Globalization.CultureInfo.InvariantCulture)

			lValue = Convert.ToDecimal(Convert.ToDouble(lValue) * Math.Pow(10.0, lWholeMagnitude), Globalization.CultureInfo.InvariantCulture)

			Dim lIntPart As Decimal = Decimal.Zero

			' A value that rounded to zero is formatted with the fixed spec "1.0".
			If lValue = 0 Then

				aFormat = "1.0"
			Else
				Dim lDecimalPart As Decimal

				' Builds a "width.decimals" spec for InternalFormat: 1230 has 4 integer digits and
				' 0 decimals, giving "4.0"; 0.012 needs 2 + 2 - 1 = 3 decimals, width 3 + 1 + 1 =
				' 5, giving "5.3"; a negative value adds one for its sign.
				If Math.Log10(Convert.ToDouble(lValue)) >= 0.0 Then
					lIntPart = Convert.ToDecimal(Math.Floor(Math.Abs(Math.Log10(Convert.ToDouble(lValue)))) + 1.0, Globalization.CultureInfo.InvariantCulture)
					lDecimalPart = If((lPrecision - lIntPart) < 0, 0, lPrecision - lIntPart)
				Else
					lDecimalPart = Convert.ToDecimal(-Math.Floor(Math.Log10(Convert.ToDouble(lValue))), Globalization.CultureInfo.InvariantCulture) + lPrecision - 1
				End If

				Dim lLength As Decimal = lDecimalPart + lIntPart + If(lDecimalPart > 0, 1, 0)
				Dim lIntPartLenIncremental As Integer = If(lIntPart = 0, 1, 0)

				Dim lFinalLength As Decimal = lLength + lIntPartLenIncremental + If(lSign < 0, 1, 0)

				aFormat = String.Format(sCulture, "{0}.{1}", lFinalLength, lDecimalPart)
			End If

			lValue *= lSign

			lResult = InternalFormat(Format.Significance, aFormat, lValue)

			Return lResult
		End Function

		''' <summary>
		''' Chooses the decimals from where a run of repeated "0" or "9" digits begins after the
		''' separator, that run being treated as the end of the significant part. The digit count
		''' before the format's separator sets the run length, clamped to 3 when below 1 and to 9
		''' when above 9.
		''' </summary>
		Private Shared Function FormatNumeric(aFormat As String, aValue As Decimal) As String
			Dim lResult As String
			Dim lDecimalSeparatorPosition As Integer = aFormat.IndexOf(sDecimalSeparator, StringComparison.Ordinal)

			Dim lMinLen As Integer = 0
			Try
				If (lDecimalSeparatorPosition = -1) Then
					lMinLen = Integer.Parse(aFormat, sCulture)
				ElseIf (lDecimalSeparatorPosition > 0) Then
					lMinLen = Integer.Parse(aFormat.Substring(0, lDecimalSeparatorPosition), sCulture)
				End If

				If lMinLen < 1 Then
					lMinLen = 3
				ElseIf lMinLen > 9 Then
					lMinLen = 9
				End If

				Dim lRoundPattern As String = "0".PadRight(lMinLen, CType("0", Char))
				Dim lBreakPattern As String = "9".PadRight(lMinLen, CType("9", Char))

				' Padding to 20 characters with zeros ensures a zero run exists after the last
				' real digit.
				lResult = aValue.ToString(sCulture).PadRight(20, CType("0", Char))

				lDecimalSeparatorPosition = lResult.IndexOf(sDecimalSeparator, StringComparison.Ordinal)

				Dim lRoundingPosition As Integer = lResult.IndexOf(lRoundPattern, StringComparison.Ordinal)

				Dim lBreakPosition As Integer = lResult.IndexOf(lBreakPattern, StringComparison.Ordinal)

				Dim lNumOfDecimals As Integer = 2
				Dim lBreakPlace As Integer = -1

				aFormat = String.Format(sCulture, ".{0}", (20 - lDecimalSeparatorPosition).ToString(sCulture))
				' For 0.2999 with run length 3 the "999" run starts before the "000" run, so 2
				' decimals are kept and the result is "0.3"; for 0.1 the "000" run gives 4
				' decimals and spec ".1", shown as "0.1". With neither run after the separator, 2
				' decimals are used.
				If lRoundingPosition <> -1 AndAlso lRoundingPosition > lDecimalSeparatorPosition AndAlso lBreakPosition <> -1 AndAlso lBreakPosition > lDecimalSeparatorPosition Then
					If lRoundingPosition < lBreakPosition Then
						lNumOfDecimals = lRoundingPosition - lDecimalSeparatorPosition + lMinLen - 1
						lBreakPlace = lNumOfDecimals - lMinLen
					Else
						lNumOfDecimals = lBreakPosition - lDecimalSeparatorPosition
						lBreakPlace = lNumOfDecimals - 1
					End If
				ElseIf (lRoundingPosition > lDecimalSeparatorPosition) Then
					lNumOfDecimals = lRoundingPosition - lDecimalSeparatorPosition + lMinLen - 1
					lBreakPlace = lNumOfDecimals - lMinLen
				ElseIf (lBreakPosition > lDecimalSeparatorPosition) Then
					lNumOfDecimals = lBreakPosition - lDecimalSeparatorPosition
					lBreakPlace = lNumOfDecimals - 1
				End If

				If lBreakPlace <> -1 Then
					aFormat = String.Format(sCulture, ".{0}", lBreakPlace)
				End If


				' Rounds half up through Double as floor(x·10^n + 0.5), so negative midpoints move
				' toward zero: -0.125 at 2 decimals gives -0.12.
				Dim lTempValue As Double = Convert.ToDouble(aValue)
				lTempValue *= Math.Pow(10, lNumOfDecimals)

				lTempValue += 0.5

				lTempValue = Math.Floor(lTempValue)

				lTempValue /= Math.Pow(10, lNumOfDecimals)

				lResult = InternalFormat(Format.Numeric, aFormat, Convert.ToDecimal(lTempValue, Globalization.CultureInfo.InvariantCulture))

				' Trailing zeros and a dangling separator are stripped from whatever
				' InternalFormat produced.
				lDecimalSeparatorPosition = lResult.IndexOf(sDecimalSeparator, StringComparison.Ordinal)
				If lDecimalSeparatorPosition <> -1 Then
					lResult = String.Format(sCulture, "{0}.{1}", lResult.Substring(0, lDecimalSeparatorPosition), lResult.Substring(lDecimalSeparatorPosition + 1).TrimEnd("0"c))
					If lResult.EndsWith(sDecimalSeparator, StringComparison.Ordinal) Then
						lResult = lResult.Substring(0, lResult.Length - 1)
					End If
				End If
			Catch ex As InvalidCastException
				Throw New BusinessException(BusinessError.FormatNotSupported)
			Catch ex As FormatException
				Throw New BusinessException(BusinessError.FormatNotSupported)
			End Try
			Return lResult
		End Function

		''' <summary>
		''' Only positive values get the plus-sign or space flag, since negatives already start with
		''' "-"; zero gets neither. Zero padding keeps a leading sign in front, so "+5" at width 4
		''' becomes "+005".
		''' </summary>
		Private Shared Function ApplyFlags(aFormatSpecifier As FormattedNumber, aDecimalValue As Decimal, aResult As String) As String
			Dim lFirstChar As Char

			If aDecimalValue > 0 Then
				aResult = PadWithSign(aFormatSpecifier, aResult)
			End If

			If aResult.Length < aFormatSpecifier.Width Then

				If aFormatSpecifier.LeftJustify Then
					aResult = aResult.PadRight(aFormatSpecifier.Width)

				ElseIf aFormatSpecifier.PadWithZeros Then
					lFirstChar = aResult.First()

					If {"+", "-", " "}.Contains(lFirstChar) Then
						aResult = String.Format(sCulture, "{0}{1}", lFirstChar, aResult.Substring(1).PadLeft(aFormatSpecifier.Width - 1, CType("0", Char)))
					Else
						aResult = aResult.PadLeft(aFormatSpecifier.Width, CType("0", Char))
					End If

				Else

					aResult = aResult.PadLeft(aFormatSpecifier.Width)
				End If
			End If

			Return aResult
		End Function

		Private Shared Function FormatInteger(aFormatSpecifier As FormattedNumber, aDecimalValue As Decimal) As String
			Dim lResult As String = String.Empty

			' Values outside the Integer range show as '#' repeated to the width.
			If aDecimalValue > Integer.MaxValue OrElse aDecimalValue < Integer.MinValue Then
				lResult = "#".ToString(sCulture).PadRight(aFormatSpecifier.Width, CType("#", Char))
			Else

				Dim lRoundedIntValue As Integer = Convert.ToInt32(Math.Round(aDecimalValue, MidpointRounding.AwayFromZero))

				If Not aFormatSpecifier.Precision IsNot Nothing Then
					If lRoundedIntValue <> 0 Then
						aFormatSpecifier.Precision = 1
					ElseIf aFormatSpecifier.ContainsDecimalSeparator Then
						aFormatSpecifier.Precision = 0
					End If
				End If

				If aFormatSpecifier.Precision Is Nothing OrElse aFormatSpecifier.Precision.Value <> 0 OrElse lRoundedIntValue <> 0 Then
					lResult = lRoundedIntValue.ToString(sCulture)
				End If

				If aFormatSpecifier.Precision IsNot Nothing Then

					' Precision is a minimum digit count with zeros inserted after any minus sign:
					' -7 at precision 3 gives "-007".
					If lResult.Replace("-", "").Length() < aFormatSpecifier.Precision.Value Then

						If lRoundedIntValue >= 0 Then
							lResult = lResult.PadLeft(aFormatSpecifier.Precision.Value, CType("0", Char))
						Else
							lResult = String.Format(sCulture, "-{0}", Math.Abs(lRoundedIntValue).ToString(sCulture).PadLeft(aFormatSpecifier.Precision.Value, CType("0", Char)))
						End If

					End If
				End If

				If lRoundedIntValue >= 0 Then
					lResult = PadWithSign(aFormatSpecifier, lResult)
				End If

				' Integer output is padded with spaces only; the zero-pad flag is not applied
				' here.
				If lResult.Length < aFormatSpecifier.Width Then

					If aFormatSpecifier.LeftJustify Then
						lResult = lResult.PadRight(aFormatSpecifier.Width)

					Else
						lResult = lResult.PadLeft(aFormatSpecifier.Width)
					End If
				End If

			End If

			Return lResult
		End Function

		''' <summary>
		''' Strips markers first, then parses with NumberStyles.Any in the custom culture; on
		''' failure aDecimalValue is left untouched and False is returned.
		''' </summary>
		Private Function ConvertToDecimal(aStringValue As String, ByRef aDecimalValue As Decimal?) As Boolean Implements IValueFormatter.ConvertToDecimal
			Dim lValue As Decimal
			aStringValue = TrimSpecialCharacters(aStringValue)

			If Decimal.TryParse(aStringValue, Globalization.NumberStyles.Any, sCulture, lValue) Then
				' success
				aDecimalValue = lValue
				Return True
			End If

			Return False
		End Function

		Private Function TrimSpecialCharacters(ByRef aStringValue As String) As String
			Dim lNewStringValue As String = aStringValue

			' A leading marker found by the prefix match is removed wherever that text occurs in
			' the string, not only at the start.
			Dim lSuffix As String = Regex.Match(aStringValue.Trim(), "^\D+").Value
			If SPECIAL_CHARACTERS.Contains(lSuffix) Then
				lNewStringValue = aStringValue.Replace(lSuffix, String.Empty).Trim()
			End If

			' Only the first configured limit suffix found is removed before returning.
			For Each lPossibleSuffix In PossibleSuffixes

				If lNewStringValue.Contains(lPossibleSuffix) Then

					lNewStringValue = lNewStringValue.Replace(lPossibleSuffix, String.Empty).Trim()
					Return lNewStringValue
				End If
			Next

			Return lNewStringValue
		End Function

		Private Shared Function PadWithSign(aFormatSpecifier As FormattedNumber, aStringValue As String) As String
			' ShowSign takes precedence over SpaceForSign when both are set.
			If aFormatSpecifier.ShowSign() Then

				Return String.Format(sCulture, "+{0}", aStringValue)
			ElseIf aFormatSpecifier.SpaceForSign() Then

				Return String.Format(sCulture, " {0}", aStringValue)
			Else

				Return aStringValue
			End If
		End Function
	End Class
End Namespace
