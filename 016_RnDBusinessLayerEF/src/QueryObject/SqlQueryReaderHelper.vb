Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace QueryObject
    ''' <summary>
    ''' Reader helper for SQL statements (value lists, multi-column lists, query validation), made
    ''' only inside this assembly like its sibling ESqlQueryReaderHelper; all behaviour comes from
    ''' QueryReaderHelper.
    ''' </summary>
    Public Class SqlQueryReaderHelper
        Inherits QueryReaderHelper

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aQuery As String,
                       Optional ByVal aSqlQueryMethod As SqlQueryMethods = Nothing, Optional ByVal aContext As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfocardsAndAttributes = Nothing)
            MyBase.New(aSession, aQuery, aSqlQueryMethod, aContext)
        End Sub

    End Class
End Namespace
