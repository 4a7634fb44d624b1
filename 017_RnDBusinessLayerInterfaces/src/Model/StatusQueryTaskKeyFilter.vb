' Describes how task keys are looked up by status: the SS column is both the filter and the join
' key into RndvSs, and the description and status id are selected from it. Getters return new
' collections on each call.
Namespace Model
''' <summary>
''' DTO for query of task keys by status values
''' </summary>
Public Class StatusQueryTaskKeyFilter
    Implements IJoinStatementForTaskKey


    Public ReadOnly Property FilterProperties As System.Collections.Generic.List(Of String) Implements IJoinStatementForTaskKey.FilterProperties
        Get
            Return New List(Of String) From {"SS"}
        End Get
    End Property

    Public ReadOnly Property JoinProperty As String Implements IJoinStatementForTaskKey.JoinProperty
        Get
            Return "SS"
        End Get
    End Property

    Public ReadOnly Property JoinTable As String Implements IJoinStatementForTaskKey.JoinTable
        Get
            Return "RndvSs"
        End Get
    End Property

    Public ReadOnly Property SelectProperties As System.Collections.Generic.Dictionary(Of String, String) Implements IJoinStatementForTaskKey.SelectProperties
        Get
            ' VALUEFIELD_StatusId reads RndvSs.SS, the same column used for the join.
            Return New Dictionary(Of String, String) From {{"DESCRIPTION", "RndvSs.DESCRIPTION_COMPUTED"}, {"VALUEFIELD_StatusId", "RndvSs.SS"}}
        End Get
    End Property
End Class
End Namespace
