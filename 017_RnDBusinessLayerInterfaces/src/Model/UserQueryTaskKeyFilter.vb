' Describes how task keys are looked up by user: five user columns are filtered, each joined on
' CONTACT in RndvContact, and a formatted full name plus the contact id are selected. Getters
' build new collections on every call.
Namespace Model
''' <summary>
''' DTO for query of task keys by user related values
''' </summary>
Public Class UserQueryTaskKeyFilter
    Implements IJoinStatementForTaskKey


    Public ReadOnly Property FilterProperties As System.Collections.Generic.List(Of String) Implements IJoinStatementForTaskKey.FilterProperties
        Get
            Return New List(Of String) From {"CREATED_BY", "ASSIGNED_BY", "PLANNED_EXECUTOR", "WHO", "EXECUTOR"}
        End Get
    End Property

    Public ReadOnly Property JoinProperty As String Implements IJoinStatementForTaskKey.JoinProperty
        Get
            Return "CONTACT"
        End Get
    End Property

    Public ReadOnly Property JoinTable As String Implements IJoinStatementForTaskKey.JoinTable
        Get
            Return "RndvContact"
        End Get
    End Property

    Public ReadOnly Property SelectProperties As System.Collections.Generic.Dictionary(Of String, String) Implements IJoinStatementForTaskKey.SelectProperties
        Get
            ' Each CASE turns a NULL name part into an empty string; with last A, first B and
            ' middle C, FULLNAME is 'A, B C', and with only first B it is 'B'.
            Return New Dictionary(Of String, String) From {{"FULLNAME", "(CASE WHEN RndvContact.LAST_NAME IS NOT NULL THEN RndvContact.LAST_NAME + ', ' ELSE '' END) + (CASE WHEN RndvContact.FIRST_NAME  IS NOT NULL THEN RndvContact.FIRST_NAME ELSE '' END) + (CASE WHEN RndvContact.MIDDLE_NAME IS NOT NULL THEN ' ' + RndvContact.MIDDLE_NAME ELSE '' END)"}, {"VALUEFIELD_UserId", "RndvContact.CONTACT"}}
        End Get
    End Property
End Class
End Namespace
