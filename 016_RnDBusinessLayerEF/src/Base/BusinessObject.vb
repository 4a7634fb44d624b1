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

#End Region

#Region "Property fields"

        Private mTaskScheduler As TaskScheduler.TaskScheduler

#End Region

    End Class

End Namespace
