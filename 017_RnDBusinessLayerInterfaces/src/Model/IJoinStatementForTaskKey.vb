' Describes a join for a task key: the columns to select, the join table and join property, and
' the properties to filter on.
Namespace Model
    Public Interface IJoinStatementForTaskKey

#Region "Properties"

        ReadOnly Property SelectProperties() As Dictionary(Of String, String)

        ReadOnly Property JoinProperty() As String

        ReadOnly Property JoinTable() As String

        ReadOnly Property FilterProperties() As List(Of String)

#End Region

    End Interface
End Namespace
