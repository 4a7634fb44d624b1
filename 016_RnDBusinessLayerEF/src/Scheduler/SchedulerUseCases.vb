Namespace Scheduler

    ''' <summary>
    ''' Names the use cases of the scheduler's flow diagrams a member takes part in; it documents
    ''' and changes nothing.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class Or AttributeTargets.Method, AllowMultiple:=True)>
    Public Class UseCaseAttribute
        Inherits System.Attribute

        Public Sub New(ParamArray aUseCases As Type())
            UseCases = aUseCases
        End Sub

        Public ReadOnly Property UseCases As Type()
        Public Property Description As String
    End Class

    ''' <summary>Use case: an event template is edited.</summary>
    Public NotInheritable Class MInitializeEditTemplate
    End Class

    ''' <summary>Use case: an event is created from an event template.</summary>
    Public NotInheritable Class MInitializeNewEventTemplate
    End Class

    ''' <summary>Use case: an event is edited.</summary>
    Public NotInheritable Class MInitializeEditEvent
    End Class

End Namespace
