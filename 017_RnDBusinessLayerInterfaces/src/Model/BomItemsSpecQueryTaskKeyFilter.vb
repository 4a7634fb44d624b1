' Supplies the join description used to find task keys by BOM item spec value: the column to
' filter on, the RndvSp table with its SP_VALUE join column, and the expressions to select. Every
' getter returns a fresh collection, so a caller that edits a returned list or dictionary changes
' nothing for later calls.
Namespace Model
''' <summary>
''' DTO for query of task keys by BOM item spec values
''' </summary>
Public Class BomItemsSpecQueryTaskKeyFilter
    Implements IJoinStatementForTaskKey


    Public ReadOnly Property FilterProperties As System.Collections.Generic.List(Of String) Implements IJoinStatementForTaskKey.FilterProperties
        Get
            Return New List(Of String) From {"CHILD_SP_VALUE"}
        End Get
    End Property

    Public ReadOnly Property JoinProperty As String Implements IJoinStatementForTaskKey.JoinProperty
        Get
            Return "SP_VALUE"
        End Get
    End Property

    Public ReadOnly Property JoinTable As String Implements IJoinStatementForTaskKey.JoinTable
        Get
            Return "RndvSp"
        End Get
    End Property

    Public ReadOnly Property SelectProperties As System.Collections.Generic.Dictionary(Of String, String) Implements IJoinStatementForTaskKey.SelectProperties
        Get
            ' Values carry the RndvSp prefix, and Material and VALUEFIELD_SP_VALUE both read
            ' SP_VALUE.
            Return New Dictionary(Of String, String) From {{"Material", "RndvSp.SP_VALUE"}, {"DESCRIPTION", "RndvSp.DESCRIPTION_COMPUTED"}, {"VALUEFIELD_SP_VALUE", "RndvSp.SP_VALUE"}}
        End Get
    End Property
End Class
End Namespace
