' Lets an object carry a SQL statement as a settable string.
Namespace Model.Interfaces
    Public Interface ISupportsSqlStatement

#Region "Properties"

        Property SqlStatement() As String

#End Region

    End Interface
End Namespace
