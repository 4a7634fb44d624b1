Namespace Model
    Public Class ODataWrapper(Of T As RnD.Common.Interfaces.IBaseDTO)
        ''' <summary>
        ''' Set on its own, never derived from value, so it may differ from value.Count.
        ''' </summary>
        Public Property count As Integer
        Public Property value As List(Of T)
    End Class
End Namespace
