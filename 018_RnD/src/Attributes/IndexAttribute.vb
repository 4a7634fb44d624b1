Namespace Model
    ''' <summary>
    ''' Gives a wrapper property its position among the object's exported values, its name and the
    ''' resource key of its short description. It carries no logic.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class IndexAttribute
        Inherits Attribute

        Public Sub New(aIndex As Integer, aName As String)
            Index = aIndex
            Name = aName
        End Sub

        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Name As String
        Public Property ShortDescription As String
        Public Property Mandatory As Boolean
    End Class
End Namespace
