Imports RnD.Common

Public Class CreateOrUpdateRowResult(Of TRow)
    Public Property Row As TRow
    Public Property IsNew As Boolean = False
    Public Property IsUpdated As Boolean = False
End Class

''' <summary>
''' Candidate value for a pivot cell: text goes in ValueS and a number in ValueF. Either one, or
''' both, may be set.
''' </summary>
Public Class Values(Of TPpsgIiCell As Global.RnD.Common.Interfaces.IPPSGCellEntity)
    Public Property ValueS As String = Nothing
    Public Property ValueF As Double? = Nothing
    Public Sub New()
    End Sub

    Public Sub New(aValueS As String, aValueF As Double?)
        ValueS = aValueS
        ValueF = aValueF
    End Sub


    Public Function HasValue() As Boolean
        ' Whitespace-only ValueS counts as a value here, even though SetValueFor skips it.
        If String.IsNullOrEmpty(ValueS) Then
            Return ValueF.HasValue
        Else
            Return True
        End If
    End Function

    Public Function SetValueFor(aCell As TPpsgIiCell) As Boolean
        Dim lValueUpdated As Boolean = False

        ' VALUE is always overwritten with ValueF, so a Nothing ValueF clears it. Only a
        ' change to a non-null number is reported as an update.
        If ValueF.HasValue AndAlso Not aCell.VALUE.Equals(ValueF) Then
            aCell.VALUE = ValueF
            lValueUpdated = True
        Else
            aCell.VALUE = ValueF
        End If


        ' VALUE_S is never cleared. Blank or whitespace ValueS leaves the existing text in
        ' place.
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
End Class
