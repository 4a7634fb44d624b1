' Describes how task keys are looked up by spec type: the filter and the join both use the STYPE
' column, joined to RndvStype, and two expressions are selected from that table. Each getter
' builds a new list or dictionary on every call.
Namespace Model
''' <summary>
''' DTO for query of task keys by spec type values
''' </summary>
Public Class SpecTypeQueryTaskKeyFilter
    Implements IJoinStatementForTaskKey


    Public ReadOnly Property FilterProperties As System.Collections.Generic.List(Of String) Implements IJoinStatementForTaskKey.FilterProperties
        Get
            Return New List(Of String) From {"STYPE"}
        End Get
    End Property

    Public ReadOnly Property JoinProperty As String Implements IJoinStatementForTaskKey.JoinProperty
        Get
            Return "STYPE"
        End Get
    End Property

    Public ReadOnly Property JoinTable As String Implements IJoinStatementForTaskKey.JoinTable
        Get
            Return "RndvStype"
        End Get
    End Property

    Public ReadOnly Property SelectProperties As System.Collections.Generic.Dictionary(Of String, String) Implements IJoinStatementForTaskKey.SelectProperties
        Get
            ' Column expressions carry the RndvStype prefix, so renaming JoinTable means editing
            ' them too.
            Return New Dictionary(Of String, String) From {{"DESCRIPTION", "RndvStype.DESCRIPTION_COMPUTED"}, {"VALUEFIELD_STYPE", "RndvStype.STYPE"}}
        End Get
    End Property
End Class
End Namespace
