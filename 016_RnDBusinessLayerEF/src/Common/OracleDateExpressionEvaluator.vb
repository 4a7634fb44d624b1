' Turns an expression containing the lowercase text "sysdate" into the current UTC time as
' invariant-culture text; other expressions pass through unchanged.
Namespace Common
  Public NotInheritable Class OracleDateExpressionEvaluator

    Private Sub New()
    End Sub

    Public Shared Function Evaluate(ByVal aExpression As String) As String

      ' The match is case-sensitive, and the whole expression, e.g. "sysdate-1", becomes the
      ' current time.
      If aExpression.Contains("sysdate") Then
        Return DateTimeOffset.UtcNow.ToString(System.Globalization.CultureInfo.InvariantCulture)
      Else
        Return aExpression
      End If
    End Function

  End Class
End Namespace
