' Extension helpers for the business layer. Deserialize turns JSON into a DTO whose concrete type
' is named inside the JSON. ToList builds a ValueList from a sequence. The IsEqualTo and
' AreNotEqual overloads compare pairs of nullable numbers, dates, strings, enums and byte arrays.
' FormatValues reformats the float/string value pair of an IHasValues object through an
' IValueFormatter. Deserialize is the only caller here of the private GetRootJson, which strips
' nested objects so the type-name lookup sees only top-level text; the module holds no fields, so
' each function works only on its arguments.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports KellermanSoftware.CompareNetObjects

Namespace ExtensionMethods


    Public Module ExtensionMethods

#Region "Private Procedures"

        ''' <summary>
        ''' Function that given a piece of JSON retrieves the root element, without trailing { or }.
        ''' </summary>
        ''' <param name="aContent">The JSON to be analyzed.</param>
        ''' <returns>The root element.</returns>
        Private Function GetRootJson(aContent As String) As String
            ''' Remove whitespace from beginning and end of JSON.
            aContent = aContent.Trim
            ''' Remove { and } from left and right side of JSON.
            aContent = aContent.TrimStart("{"c)
            ' TrimStart and TrimEnd remove every leading and trailing brace, not just one, so for
            ' "{"a":{"b":1}}" the inner closing brace goes too, leaving "a":{"b":1 and a result of
            ' "a":.
            aContent = aContent.TrimEnd("}"c)

            Dim i = 0

            ' braceNesting counts every "{" seen and targetBraceLevel every "}" seen; the two are
            ' equal only while the scan is outside all nested objects, which is when characters
            ' are kept.
            Dim braceNesting = 0
            Dim targetBraceLevel = 0

            Dim stringRootElement = New System.Text.StringBuilder

            ' Braces inside JSON string values are counted as well, since the scan does not track
            ' quotes.
            While i < aContent.Length

                ' Incrementing before the append check keeps the "{" itself out of the result.
                If aContent(i) = "{" Then

                    braceNesting = braceNesting + 1

                End If
                'Add characters to the rootElement as long as you haven’t yet encountered the first "}".
                If braceNesting = targetBraceLevel Then
                    ''' Store the character in the root element string.
                    stringRootElement.Append(aContent(i))
                End If

                ' Incrementing after the append check keeps the "}" itself out but lets the
                ' characters after it back in. Trace for "TypeName":"X","C":{"a":1},"b":2: text up
                ' to "C": is kept, "{" makes nesting 1 and skips "a":1, "}" raises the target to
                ' 1, and ,"b":2 is kept again, giving "TypeName":"X","C":,"b":2.
                If aContent(i) = "}" Then
                    targetBraceLevel = targetBraceLevel + 1
                End If

                ''' Increment the counter.
                i = i + 1

            End While

            ''' Return the root element.
            Return stringRootElement.ToString

        End Function

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Method that given a valid Json object, and with the addition of a type name property i.e. TypeName, deserializes the Json object into a 
        ''' relevant DTO.
        ''' Apart from this requirement, the Json object should also have the exact property names and data types as defined in the DTO class to be 
        ''' deserialized.
        ''' </summary>
        <Extension()>
        Public Function Deserialize(Of T As IBaseDTO)(aJson As String) As T

            ''' Check if the additional container property TypeName is present in the JSON object.
            Dim type As Type = TypeHelpers.GetTypeByName(Of IDTOWithLifecycle)(TypeHelpers.GetTypeName(GetRootJson(aJson)))
            ' The type is resolved from the stripped root text and looked up against
            ' IDTOWithLifecycle; Nothing means no type was found. TypeNameHandling.None makes
            ' Json.NET ignore any $type metadata, so only this lookup chooses the class. The
            ' resulting Object is converted to T on return, so a resolved type that is not a T
            ' raises InvalidCastException there.
            If type Is Nothing Then
                Throw New BusinessException("The JSON object has no TypeName property!")
            End If

            ''' Create an instance of the Json to Deserialize, and populate it with data from the Json object.
            ''' Note: missing properties or properties with invalid data types are allowed (i.e. these will get defaultValue).
            Return JsonConvert.DeserializeObject(aJson, type, New JsonSerializerSettings With {.TypeNameHandling = TypeNameHandling.None, .NullValueHandling = NullValueHandling.Ignore})

        End Function

        ''' <summary>
        ''' This is a plain function (no Extension attribute), so it is called with the sequence as
        ''' its argument; with a static IQueryable type, overload resolution picks this one over the
        ''' IEnumerable version.
        ''' </summary>
        Public Function ToList(Of T As IValueListItem)(aSource As IQueryable(Of T)) As ValueList(Of T)

            Return New ValueList(Of T)(aSource)

        End Function

        Public Function ToList(Of T As IValueListItem)(aSource As IEnumerable(Of T)) As ValueList(Of T)

            Return New ValueList(Of T)(aSource)

        End Function

        <Extension()>
        Public Function AreNotEqual(doubleValue As Nullable(Of Double), decimalValue As Nullable(Of Decimal)) As Boolean

            ' CType maps a Nothing decimal to a Nothing double, and Nullable.Compare treats
            ' Nothing as equal to Nothing and lower than any value. So (Nothing, Nothing) gives
            ' False, (1.5, Nothing) gives True, and (2.0, 2D) gives False. The decimal is
            ' converted to double before comparing.
            If Nullable.Compare(doubleValue, CType(decimalValue, Nullable(Of Double))) <> 0 Then
                Return True
            End If

            Return False

        End Function

        <Extension()>
        Public Function IsEqualTo(currentDouble As Nullable(Of Double), newDouble As Nullable(Of Double)) As Boolean

            ' When only one side is Nothing, GetValueOrDefault turns it into 0, so Nothing and 0.0
            ' count as equal. CompareTo also treats NaN as equal to NaN.
            If currentDouble Is Nothing AndAlso newDouble Is Nothing Then

                Return True

            ElseIf currentDouble.GetValueOrDefault.CompareTo(newDouble.GetValueOrDefault) <> 0 Then

                Return False

            Else

                Return True

            End If

        End Function

        <Extension()>
        Public Function IsEqualTo(currentDecimal As Nullable(Of Decimal), newDecimal As Nullable(Of Decimal)) As Boolean

            ' As with the double overload, a lone Nothing is read as 0D, so Nothing equals 0D but
            ' not 1D.
            If currentDecimal Is Nothing AndAlso newDecimal Is Nothing Then

                Return True

            ElseIf currentDecimal.GetValueOrDefault <> newDecimal.GetValueOrDefault Then

                Return False

            Else

                Return True

            End If

        End Function

        <Extension()>
        Public Function IsEqualTo(currentBoolean As Nullable(Of Boolean), newBoolean As Nullable(Of Boolean)) As Boolean

            ' Unlike the numeric overloads, Nothing here is never equal to False; both sides must
            ' be Nothing or both must hold a value.
            If currentBoolean Is Nothing AndAlso newBoolean Is Nothing Then

                Return True

            ElseIf currentBoolean IsNot Nothing AndAlso newBoolean IsNot Nothing Then

                Return currentBoolean.GetValueOrDefault = newBoolean.GetValueOrDefault

            Else

                Return False

            End If

        End Function

        <Extension()>
        Public Function IsEqualTo(currentvalue As Decimal, newvalue As Nullable(Of Decimal)) As Boolean

            ' A Nothing new value is never equal, even when the current value is 0.
            If newvalue Is Nothing Then

                Return False

            ElseIf currentvalue <> newvalue.GetValueOrDefault Then

                Return False

            Else

                Return True

            End If

        End Function

        <Extension()>
        Public Function IsEqualTo(currentString As String, newString As String) As Boolean

            ' String.Compare is case-sensitive and culture-aware; Nothing equals only Nothing, and
            ' it sorts before the empty string, so Nothing and "" are unequal.
            Return String.Compare(currentString, newString) = 0

        End Function

        <Extension()>
        Public Function IsEqualTo(currentDate As Nullable(Of Date), newDate As Nullable(Of Date)) As Boolean

            ' Both sides fall back to Date.MinValue, so Nothing compares equal to #1/1/0001# and
            ' always equal to another Nothing.
            If currentDate.GetValueOrDefault <> newDate.GetValueOrDefault Then

                Return False

            Else

                Return True

            End If

        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As NullableBool, newValue As NullableBool) As Boolean
            ' The enum overloads from here down compare the text from GetDescription rather than
            ' the numeric member values. Two members with the same description therefore count as
            ' equal.
            If String.Compare(currentValue.GetDescription, newValue.GetDescription) <> 0 Then

                Return False

            Else

                Return True

            End If
        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As DelayUnit, newValue As DelayUnit) As Boolean
            If String.Compare(currentValue.GetDescription, newValue.GetDescription) <> 0 Then

                Return False

            Else

                Return True

            End If
        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As AllowModify, newValue As AllowModify) As Boolean
            If String.Compare(currentValue.GetDescription, newValue.GetDescription) <> 0 Then

                Return False

            Else

                Return True

            End If
        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As CalculationMethod, newValue As CalculationMethod) As Boolean
            If String.Compare(currentValue.GetDescription, newValue.GetDescription) <> 0 Then

                Return False

            Else

                Return True

            End If
        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As CellType, newValue As CellType) As Boolean
            If String.Compare(currentValue.GetDescription, newValue.GetDescription) <> 0 Then

                Return False

            Else

                Return True

            End If
        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As ThreeState, newValue As ThreeState) As Boolean
            If String.Compare(currentValue.GetDescription, newValue.GetDescription) <> 0 Then

                Return False

            Else

                Return True

            End If
        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As LookUpPtrIE, newValue As LookUpPtrIE) As Boolean
            If String.Compare(currentValue.GetDescription, newValue.GetDescription) <> 0 Then

                Return False

            Else

                Return True

            End If
        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As ValueListType, newValue As ValueListType) As Boolean
            If String.Compare(currentValue.GetDescription, newValue.GetDescription) <> 0 Then

                Return False

            Else

                Return True

            End If
        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As DisplayType, newValue As DisplayType) As Boolean
            If String.Compare(currentValue.GetDescription, newValue.GetDescription) <> 0 Then

                Return False

            Else

                Return True

            End If
        End Function

        <Extension()>
        Public Function IsEqualTo(currentValue As Byte(), newValue As Byte()) As Boolean
            ''' Reference to the same object or both are null.
            If currentValue Is newValue Then
                Return True
            End If

            ''' Either is null.
            If currentValue Is Nothing OrElse newValue Is Nothing Then
                Return False
            End If

            ''' Different lengths.
            If currentValue.Length <> newValue.Length Then
                Return False
            End If

            ''' Compare bytes.
            For loopVariable As Integer = 0 To currentValue.Length - 1 Step +1
                ' The earlier length check guarantees every index is valid for both arrays; the
                ' loop returns at the first differing byte.
                If currentValue(loopVariable) <> newValue(loopVariable) Then
                    Return False
                End If
            Next

            ''' OK, the arrays are the same.
            Return True

        End Function

        <Extension()>
        Public Sub FormatValues(aObjectHavingValues As IHasValues, aValueFormatter As IValueFormatter)

            ' Xor lets formatting run only when exactly one of the pair is filled. A ValueF of
            ' Nothing with ValueS "12.5" proceeds, as does a set ValueF with a blank ValueS. Both
            ' set, or both empty, leaves the object untouched.
            If aObjectHavingValues.ValueF Is Nothing Xor String.IsNullOrWhiteSpace(aObjectHavingValues.ValueS) Then

                Dim formattedValue = aValueFormatter.FormatResult(CType(aObjectHavingValues.ValueF, Nullable(Of Decimal)), aObjectHavingValues.ValueS, aObjectHavingValues.Format)
                ' Both fields are written together and only on a valid result, so a failed format
                ' leaves the original ValueF and ValueS as they were.
                If formattedValue.IsValid Then
                    aObjectHavingValues.ValueF = formattedValue.DecimalValue
                    aObjectHavingValues.ValueS = formattedValue.StringValue
                End If

            End If

        End Sub

#End Region

    End Module

End Namespace
