Imports RnD.Common.Interfaces

Namespace Model
''' <summary>
''' Data transfer object for Task type
''' </summary>
Public Class TaskTypeDTO
    Inherits BaseDTO
    ''' <summary>
    ''' External unique anchor
    ''' </summary>
    Public Property TaskType() As String

    ''' <summary>
    ''' Long description (needed in runtime for non I18N installation and if I18 is missing for some language)
    ''' </summary>
    Public Property Description As String
End Class
End Namespace
