' Carries one grid cell's value as a text and number pair and writes it onto cell entities.
' GetPropertyValue reads a row's property by reflection into a Values, putting a number in ValueF
' or text in ValueS. SetValueFor then copies that pair onto a cell and reports whether anything
' changed. CreateOrUpdateRowResult pairs a row with flags for whether it was created or updated.
Imports RnD.Common

Public Class CreateOrUpdateRowResult(Of TRow)
    Public Property Row As TRow
    Public Property IsNew As Boolean = False
    Public Property IsUpdated As Boolean = False
End Class

Public Class Values(Of TPpsgIiCell As Global.RnD.Common.Interfaces.IPPSGCellEntity)
    Public Property ValueS As String = Nothing
    Public Property ValueF As Double? = Nothing
    Public Sub New()
    End Sub

    Public Sub New(aValueS As String, aValueF As Double?)
        ValueS = aValueS
        ValueF = aValueF
    End Sub


    ''' <summary>
    ''' Empty text falls back to ValueF, while text of only spaces still counts here, though
    ''' SetValueFor does not write it.
    ''' </summary>
    Public Function HasValue() As Boolean
        If String.IsNullOrEmpty(ValueS) Then
            Return ValueF.HasValue
        Else
            Return True
        End If
    End Function

    Public Function SetValueFor(aCell As TPpsgIiCell) As Boolean
        Dim lValueUpdated As Boolean = False

        ' VALUE is always set to ValueF, but only a set number that differs counts as a change, so
        ' a Nothing ValueF clears VALUE without making the method return True.
        If ValueF.HasValue AndAlso Not aCell.VALUE.Equals(ValueF) Then
            aCell.VALUE = ValueF
            lValueUpdated = True
        Else
            aCell.VALUE = ValueF
        End If


        ' Blank or whitespace text leaves VALUE_S as it was; a differing text, compared
        ' case-sensitively, counts as a change.
        If Not String.IsNullOrWhiteSpace(ValueS) Then
            If Not String.Equals(aCell.VALUE_S, ValueS) Then
                aCell.VALUE_S = ValueS
                lValueUpdated = True
            End If

        End If
        Return lValueUpdated
    End Function
End Class

Public NotInheritable Class PPSGPropertyValue

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The value a grid row stub holds in the column aFieldName (its property of that name, case
    ''' ignored): a number goes to ValueF, text to ValueS; a column the row has no property for
    ''' gives an empty value.
    ''' </summary>
    Public Shared Function GetPropertyValue(Of TPpsgIiCell As Global.RnD.Common.Interfaces.IPPSGCellEntity)(aFieldName As String, aRow As Object) As Values(Of TPpsgIiCell)
        Dim lProperty = If(aRow Is Nothing OrElse String.IsNullOrEmpty(aFieldName), Nothing,
                           aRow.GetType().GetProperty(aFieldName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase))
        If lProperty Is Nothing Then Return New Values(Of TPpsgIiCell)()
        Dim lValue = lProperty.GetValue(aRow)
        If lValue Is Nothing Then Return New Values(Of TPpsgIiCell)()
        ' Unwrapping Nullable lets a Double? or Integer? property count as numeric; any other
        ' type, such as Short or Date, comes back as invariant-culture text.
        Dim lType = If(Nullable.GetUnderlyingType(lProperty.PropertyType), lProperty.PropertyType)
        If lType Is GetType(Double) OrElse lType Is GetType(Decimal) OrElse lType Is GetType(Single) OrElse lType Is GetType(Integer) OrElse lType Is GetType(Long) Then
            Return New Values(Of TPpsgIiCell)(Nothing, Convert.ToDouble(lValue, Globalization.CultureInfo.InvariantCulture))
        End If
        Return New Values(Of TPpsgIiCell)(Convert.ToString(lValue, Globalization.CultureInfo.InvariantCulture), Nothing)
    End Function

End Class
