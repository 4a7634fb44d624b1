Imports RnD.Model.EF

Namespace LifecycleUtils
    Public Module LifecycleUtils

        ''' <summary>
        ''' This function finds the index of given row within the worksheet
        ''' </summary>
        ''' <param name="aMeRowNo">ROWNR from MeDTO</param>
        Public Function GetMethodIndexInWorksheet(ByVal aMeRowNo As Integer, ByVal aWsScMes As IEnumerable(Of RndvWsScMe)) As Integer
            ' Returns the zero-based position in aWsScMes of the first entry whose ROWNR matches
            ' aMeRowNo, or -1 when none matches or the sequence is empty.
            For k = 0 To aWsScMes.Count - 1
                Dim objWsScMe As RndvWsScMe = aWsScMes.ElementAt(k)
                If objWsScMe.ROWNR = aMeRowNo Then
                    Return k
                End If
            Next
            Return -1
        End Function
    End Module
End Namespace
