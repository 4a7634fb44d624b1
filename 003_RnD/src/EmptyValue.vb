' Shared singleton that marks a value as empty. It reports ValueTypes.Empty and IsEmpty True,
' keeps the inherited IsResolved True, and holds no value to return.
Option Explicit On
Option Strict On

Public Class EmptyValue
    Inherits BaseValueType

#Region "Singleton"

    Private Sub New()
        ' prevent instanciation
    End Sub

    Private Shared ReadOnly mLock As New Object
    ''' <summary>
    ''' Created when the type initializes; Instance hands it out under mLock.
    ''' </summary>
    Private Shared mInstance As EmptyValue = New EmptyValue

    Public Shared ReadOnly Property Instance As EmptyValue
        Get
            SyncLock mLock
                If (mInstance Is Nothing) Then
                    mInstance = New EmptyValue
                End If

                Return mInstance
            End SyncLock
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property ValueType As ValueTypes
        Get
            Return ValueTypes.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property IsEmpty As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetValue() As Object
        ' Callers must check IsEmpty before calling GetValue, because reading this value always
        ' throws InvalidValueException.
        Throw New InvalidValueException
    End Function
End Class
