Namespace Model
    ''' <summary>
    ''' Names the event topic that a change of the marked property is published under. It carries
    ''' no logic.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class EventPublicationAttribute
        Inherits Attribute

        Public Sub New(aTopic As String)
            Topic = aTopic
        End Sub

        Public ReadOnly Property Topic As String
    End Class
End Namespace
