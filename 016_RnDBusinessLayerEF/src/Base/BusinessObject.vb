Namespace Base

    Partial Public Class BusinessObject
        Inherits SessionObject

#Region "Property methods"

        ''' <summary>
        ''' Built from this object's session on first read, then the same instance is returned for
        ''' the rest of this object's life.
        ''' </summary>
        Public ReadOnly Property TaskScheduler As TaskScheduler.TaskScheduler
            Get
                If mTaskScheduler Is Nothing Then
                    mTaskScheduler = New TaskScheduler.TaskScheduler(Session)
                End If

                Return mTaskScheduler
            End Get
        End Property

        ''' <summary>
        ''' Whether a nested list of an updated DTO has to be saved. A list that only one side holds
        ''' is set to an empty list there, so that both can be compared; both lists Nothing means
        ''' nothing to save.
        ''' </summary>
        Protected Function CheckAndSetNestedProperty(Of T)(ByRef aNewValue As IEnumerable(Of T), ByRef aOldValue As IEnumerable(Of T)) As Boolean
            If aNewValue Is Nothing AndAlso aOldValue Is Nothing Then
                Return False
            End If
            If aNewValue Is Nothing Then
                aNewValue = New List(Of T)
            End If
            If aOldValue Is Nothing Then
                aOldValue = New List(Of T)
            End If
            Return Not Utilities.CompareObjectsUtils.GetObjectComparer().Compare(aNewValue.ToList(), aOldValue.ToList()).AreEqual
        End Function

        ''' <summary>
        ''' The same for the DTOs' List properties, which an Option Strict On caller cannot pass by
        ''' reference as IEnumerable.
        ''' </summary>
        Protected Function CheckAndSetNestedProperty(Of T)(ByRef aNewValue As List(Of T), ByRef aOldValue As List(Of T)) As Boolean
            Dim lNewValue As IEnumerable(Of T) = aNewValue, lOldValue As IEnumerable(Of T) = aOldValue
            Dim lResult = CheckAndSetNestedProperty(lNewValue, lOldValue)
            If aNewValue Is Nothing Then aNewValue = DirectCast(lNewValue, List(Of T))
            If aOldValue Is Nothing Then aOldValue = DirectCast(lOldValue, List(Of T))
            Return lResult
        End Function

#End Region

#Region "Property fields"

        Private mTaskScheduler As TaskScheduler.TaskScheduler

        ''' <summary>
        ''' Helpers that derived classes make on first use from the session, behind their own properties.
        ''' </summary>
        Protected mTimeZone As Timezone.TimeZone
        Protected mHistory As History.History
        Friend mHistoryManager As History.HistoryManager

#End Region

    End Class

End Namespace
