' Runs an Entity SQL query through the context's ObjectContext and returns one scalar value from
' it. Execute throws a BusinessException when the query yields no value, whereas ExecuteOrDefault
' returns Nothing. Both go through ExecuteInternal.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.EF
Imports System.Data.Entity.Core
Imports System.Data.Entity.Infrastructure
Imports LorriVio.Logger

Namespace Common
    Public Class EsqlProvider
        Inherits BusinessObject
        Implements IDbQueryProvider

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function Execute(aQuery As String) As Object Implements IDbQueryProvider.Execute
            Return ExecuteInternal(aQuery, True)
        End Function

        Public Function ExecuteOrDefault(aQuery As String) As Object Implements IDbQueryProvider.ExecuteOrDefault
            Return ExecuteInternal(aQuery, False)
        End Function

        Private Function ExecuteInternal(aQuery As String, aThrowOnNothing As Boolean) As Object
            ' NoTracking keeps the materialized results out of the context. Every row is read into
            ' the list before the first one is inspected.
            Dim lResultCollection As List(Of Object) = DirectCast(Session.Context, IObjectContextAdapter).ObjectContext.CreateQuery(Of Object)(aQuery).Execute(Objects.MergeOption.NoTracking).ToList
            ' An empty result, or a first element that is Nothing, counts as no value. The
            ' exception message is the translated text with the query appended.
            If lResultCollection Is Nothing OrElse lResultCollection.Count = 0 OrElse lResultCollection(0) Is Nothing Then
                If aThrowOnNothing Then
                    Throw New BusinessException(GetTranslatedException("ResultQuery") & aQuery)
                Else
                    Return Nothing
                End If
            Else
                Dim lResult As Object = lResultCollection.FirstOrDefault
                Dim lType As Type = lResult.GetType
                ' Only a value type or a String is accepted, so the query must project a single
                ' scalar, as SELECT VALUE does. A row record or an entity raises NrFieldsQuery.
                If Not lType.IsValueType AndAlso Not lType Is GetType(String) Then
                    Throw New BusinessException(GetTranslatedException("NrFieldsQuery"))
                Else
                    ' Extra rows are only logged as a warning, and the first row's value is
                    ' returned.
                    If lResultCollection.Count > 1 Then
                        LogManager.GetLogger(Me.GetType).Warn("Query returned multiple rows. Query: " & aQuery)
                    End If
                    Return lResult
                End If
            End If
        End Function


    End Class
End Namespace
