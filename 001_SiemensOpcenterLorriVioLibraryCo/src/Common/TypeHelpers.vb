Imports System.Globalization

Namespace Common
    ''' <summary>
    ''' Conversions of configuration values.
    ''' </summary>
    Public NotInheritable Class TypeHelpers

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A Boolean is returned as is, text is parsed ("true"/"false", any case); Nothing and text
        ''' that is no Boolean give Nothing.
        ''' </summary>
        Public Shared Function ConvertToNullableBoolean(aValue As Object) As Boolean?
            If aValue Is Nothing Then
                Return Nothing
            End If
            If TypeOf aValue Is Boolean Then
                Return DirectCast(aValue, Boolean)
            End If
            Dim lResult As Boolean
            If Boolean.TryParse(Convert.ToString(aValue, CultureInfo.InvariantCulture), lResult) Then
                Return lResult
            End If
            Return Nothing
        End Function

    End Class
End Namespace
