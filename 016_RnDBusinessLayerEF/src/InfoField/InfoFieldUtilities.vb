' Reads a property of an object into a DecimalStringValuePair, choosing number or text by whether
' BomCellUtilities treats the property's name as numeric.
Imports System.Reflection
Imports RnD.Common.Model

Namespace InfoField
    Public Class InfoFieldUtilities


        Friend Shared Function GetNumericValueOfProperty(prop As PropertyInfo, aObject As Object) As Nullable(Of Decimal)
            Dim lValue = prop.GetValue(aObject)
            ' Convert.ToDecimal turns Nothing into 0, so an unset property is returned as Nothing
            ' before the conversion.
            If lValue Is Nothing Then
                Return Nothing
            End If
            Return Convert.ToDecimal(lValue)
        End Function

        Friend Shared Function GetStringValueOfProperty(prop As PropertyInfo, aObject As Object) As String
            ' Convert.ToString returns an empty string for Nothing, so an unset text property
            ' reads the same as an empty one.
            Return Convert.ToString(prop.GetValue(aObject))
        End Function

        Public Shared Function GetPropertyValue(aObject As Object, aProperty As PropertyInfo) As DecimalStringValuePair
            Dim valuePair = New DecimalStringValuePair()

            ' Only the name decides here and the property's own type is not checked, so the value
            ' of a property judged numeric must convert to Decimal.
            If (BomCellUtilities.IsNumericProperty(aProperty.Name)) Then
                valuePair.DecimalValue = GetNumericValueOfProperty(aProperty, aObject)
                valuePair.IsDecimal = True
            Else
                valuePair.StringValue = GetStringValueOfProperty(aProperty, aObject)
                valuePair.IsDecimal = False
            End If

            Return valuePair
        End Function


    End Class
End Namespace
