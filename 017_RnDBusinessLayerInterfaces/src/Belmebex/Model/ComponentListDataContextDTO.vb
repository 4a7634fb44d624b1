' Context objects pass a list of full components together with the selected one, and the explode
' variant adds a format string.
Namespace Belmebex.Model
    Public Class ExplodeComponentDataContextDTO
        Inherits ComponentListDataContextDTO
        Property Format As String
    End Class

    Public Class ComponentListDataContextDTO
        Inherits Global.RnD.Common.Interfaces.BaseDTO
        Property ComponentList As List(Of ComponentFullDTO)
        Property SelectedComponent As ComponentFullDTO
    End Class

End Namespace
