' Stores a value that a DTO holds as a number (ValueF) and as text (ValueS), then notifies
' listeners. SaveValue does nothing when both incoming parts equal the stored ones. Otherwise it
' stores the input almost raw, or runs each part through the API's value formatter. In the
' formatting path, a format already on the DTO takes precedence over the argument. An empty Format
' or Unit on the DTO is then filled from the arguments.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Model.BaseTypes

Namespace Model
    Public MustInherit Class CustomizationObjectWithValues(Of TType As {Class, IHasValues}, TEntity As {Class, IEntity})
        Inherits CustomizationObjectWithChangeTracking(Of TType, TEntity)
        Implements ISupportsValueSaving

        Protected Sub New()
        End Sub

        Public Sub New(ByVal aDTO As TType, ByVal api As API.IAPI)
            MyBase.New(aDTO, api)
        End Sub

        ''' <summary>
        ''' Save the specified Object value (DTO type IHasValues) with possibility of formatting
        ''' setting property ValueS and ValueF in the DTO
        ''' </summary>
        ''' <param name="aFloatValue">the value in a numeric format</param>
        ''' <param name="aStringValue">the value in a string format</param>
        ''' <param name="aFormat">Format of the value</param>
        ''' <param name="aUnit">Unit of the value</param>
        ''' <param name="aSkipFormatting">the value should be saved exactly as come as a parameter without formatting, used by calculation engine</param>
        Public Overridable Sub SaveValue(ByVal aFloatValue As Double?, ByVal aStringValue As String, _
                                         Optional ByVal aFormat As String = "", Optional ByVal aUnit As String = "", _
                                         Optional ByVal aSkipFormatting As Boolean = False) Implements ISupportsValueSaving.SaveValue
            ' save only what has changed or if it was never saved before
            If Nullable.Compare(aFloatValue, InternalDTO.ValueF) <> 0 _
                OrElse String.Compare(aStringValue, InternalDTO.ValueS) <> 0 Then

                Dim newFormattedValue As New FormattedValueDTO

                ' Raw path, for callers such as the calculation engine; Format and Unit stay
                ' untouched. Example: 2.5 with an empty or blank string stores ValueS "2.5"
                ' through the invariant culture, whatever the thread culture. A non-blank string
                ' is kept as given.
                If aSkipFormatting Then
                    Dim formatted As String = If(aFloatValue.HasValue _
                                                    , aFloatValue.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) _
                                                    , Nothing)
                    InternalDTO.ValueF = aFloatValue
                    InternalDTO.ValueS = If(String.IsNullOrWhiteSpace(aStringValue), formatted, aStringValue)
                Else
                    ' Converts the Double to Decimal for the formatter, and Nothing stays Nothing
                    ' rather than becoming zero.
                    Dim valueF = If(aFloatValue Is Nothing _
                                    , CType(Nothing, Decimal?) _
                                    , Convert.ToDecimal(aFloatValue, System.Globalization.CultureInfo.InvariantCulture))

                    ' The formatter runs on the text alone and on the number alone. The text
                    ' result wins, so the number's string is used only when text formatting gives
                    ' nothing. The argument's format applies only while the DTO has none.
                    If String.IsNullOrEmpty(InternalDTO.Format) Then
                        Dim formattedText = InstanceAPI.BusinessObjectFactory.ValueFormatter.FormatResult(Nothing, aStringValue, aFormat).StringValue
                        Dim formattedNumber = InstanceAPI.BusinessObjectFactory.ValueFormatter.FormatResult(valueF, String.Empty, aFormat)
                        newFormattedValue.StringValue = If(String.IsNullOrEmpty(formattedText), formattedNumber.StringValue, formattedText)
                        newFormattedValue.DecimalValue = formattedNumber.DecimalValue
                    Else
                        Dim formattedText = InstanceAPI.BusinessObjectFactory.ValueFormatter.FormatResult(Nothing, aStringValue, InternalDTO.Format).StringValue
                        Dim formattedNumber = InstanceAPI.BusinessObjectFactory.ValueFormatter.FormatResult(valueF, String.Empty, InternalDTO.Format)
                        newFormattedValue.StringValue = If(String.IsNullOrEmpty(formattedText), formattedNumber.StringValue, formattedText)
                        newFormattedValue.DecimalValue = formattedNumber.DecimalValue
                    End If

                    ' Runs after formatting, so the first save formats with aFormat and also
                    ' records it, and later saves use the stored Format.
                    TryOverrideUnitAndFormat(aFormat, aUnit)

                    CType(InternalDTO, IHasValues).ValueF = newFormattedValue.DecimalValue
                    InternalDTO.ValueS = newFormattedValue.StringValue
                End If

                ' Passes the stored, possibly formatted values, not the raw arguments.
                OnValueChanged(InternalDTO.ValueF, InternalDTO.ValueS)
            End If
        End Sub

        Protected Overridable Sub OnValueChanged(ByVal aValueF As Double?, ByVal aValueS As String)
            NotifyPropertyChanged()
        End Sub

        ''' <summary>
        ''' Fills only empty slots, so a later argument never replaces an existing Format or Unit.
        ''' </summary>
        Private Sub TryOverrideUnitAndFormat(ByVal aFormat As String, ByVal aUnit As String)
            If String.IsNullOrEmpty(InternalDTO.Format) Then
                InternalDTO.Format = aFormat
            End If

            If String.IsNullOrEmpty(InternalDTO.Unit) Then
                InternalDTO.Unit = aUnit
            End If
        End Sub
    End Class
End Namespace
