' Carries a task's name and type as DataContract members, so both are serialized.
Imports System.Runtime.Serialization

Namespace TaskDefinition

    <DataContract()>
    <KnownType(GetType(ITaskDetails))>
    Public Class TaskDetails
        Implements ITaskDetails

        <DataMember>
        Public Property Task As String Implements ITaskDetails.Task
        <DataMember>
        Public Property TaskType As String Implements ITaskDetails.TaskType
    End Class

End Namespace
