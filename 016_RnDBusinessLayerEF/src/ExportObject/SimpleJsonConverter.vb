Imports Newtonsoft.Json
Imports RnD.Common.Enums
Imports PostSharp.Patterns.Diagnostics

Namespace ExportObject

    ''' <summary>
    ''' Custom converter for Json conversion.
    ''' </summary>
    Public Class SimpleJsonConverter
        Inherits JsonConverter

        ''' <summary>
        ''' CanRead is false, because this has nothing to do with reading.
        ''' </summary>
        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                ' Returning False makes Json.NET deserialize these types itself, so it never calls
                ' ReadJson.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Not implemented, because this is used just for writing.
        ''' </summary>
        <Log(AttributeExclude:=True)>
        Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
            Throw New NotImplementedException("Unneccessary because CanRead is false.")
        End Function

        ''' <summary>
        ''' CanConvert is true if the type of the parameter is decimal, boolean or NullableBool.
        ''' </summary>
        <Log(AttributeExclude:=True)>
        Public Overrides Function CanConvert(objectType As Type) As Boolean
            Return objectType Is GetType(Decimal) OrElse objectType Is GetType(Boolean) OrElse objectType Is GetType(NullableBool)
        End Function

        ''' <summary>
        ''' It writes whole decimal values without decimal places and booleans as quoted strings.
        ''' In opposite case it converts the value in an unquoted value.
        ''' </summary>
        <Log(AttributeExclude:=True)>
        Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
            ' IsWholeValue is true only for Decimal, so booleans and NullableBool always fall
            ' through to the Else branch.
            If IsWholeValue(value) Then
                ' A whole decimal loses its scale here, e.g. 12.00 is written as 12. Whole values
                ' outside the Int64 range make Convert.ToInt64 throw OverflowException.
                writer.WriteRawValue(JsonConvert.ToString(Convert.ToInt64(value)))
            Else
                If value.GetType Is GetType(Boolean) Then
                    If CBool(value) Then
                        ' The raw text includes the quotes, so the output is the JSON string
                        ' "True", not the literal true.
                        writer.WriteRawValue("""True""")
                    Else
                        writer.WriteRawValue("""False""")
                    End If
                ElseIf value.GetType Is GetType(NullableBool) AndAlso CInt(value) = 0 Then
                    writer.WriteRawValue("""False""")
                Else
                    writer.WriteRawValue(JsonConvert.ToString(value))
                End If
            End If
        End Sub

        ''' <summary>
        ''' The decimal value represents an whole value.
        ''' </summary>
        <Log(AttributeExclude:=True)>
        Private Shared Function IsWholeValue(value As Object) As Boolean
            If value.[GetType]() Is GetType(Decimal) Then
                Dim dec = Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
                ' Truncate drops the fraction toward zero, so -3.0 and 12.00 count as whole but
                ' 3.5 does not.
                Return (dec = Math.Truncate(dec))
            Else
                Return False
            End If
        End Function

    End Class
End Namespace
