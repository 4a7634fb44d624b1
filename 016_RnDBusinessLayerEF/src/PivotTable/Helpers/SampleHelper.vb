' Builds one pivot-table sample entry with an ID, display text, a dirty flag and an optional
' number parsed from text. The numeric text is parsed once, in the constructor. Blank text or the
' literal "null" leaves FloatValue empty, and text that does not parse raises
' InconsistencyException.
Imports RnD.BusinessLayer.EF.Exceptions

Namespace PivotTable.Helpers

    ''' <summary>
    ''' Overview information about sample for pivot table 
    ''' </summary>
    Public Class SampleHelper
        Public Sub New(aId As Decimal, aValue As String, aNumericValue As String, Optional aIsDirty As Boolean = False)
            Me.ID = aId
            Me.Value = aValue
            If aIsDirty Then
                Me.IsDirty = True
            Else
                Me.IsDirty = False
            End If
            Dim lNum As Double = 0
            ' The "null" check is exact and case-sensitive, so "NULL" falls through to TryParse
            ' and throws.
            If String.IsNullOrWhiteSpace(aNumericValue) OrElse aNumericValue.Equals("null") Then
                FloatValue = Nothing
            ElseIf Double.TryParse(aNumericValue, lNum) Then
                FloatValue = lNum
            Else
                Throw New InconsistencyException(String.Format(Constants.CustomConstants.Culture, "The value {0} is not a valid floating point number.", aNumericValue))
            End If


        End Sub

        Public Property IsDirty As Boolean
        Public Property ID As Decimal
        Public Property Value As String

        Public Property FloatValue As Nullable(Of Double)
    End Class

End Namespace
