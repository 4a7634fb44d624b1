' Shared singleton that marks a value that cannot be resolved. It reports IsEmpty True and
' IsResolved False, and reading it throws UnresolvedValueException instead of returning data.
Option Explicit On
Option Strict On

Public Class UnresolvedValue
    Inherits BaseValueType

#Region "Singleton"

    Private Sub New()
        ' prevent instanciation
    End Sub

    Private Shared ReadOnly mLock As New Object
    Private Shared mInstance As UnresolvedValue = New UnresolvedValue

    Public Shared ReadOnly Property Instance As UnresolvedValue
        Get
            SyncLock mLock
                If (mInstance Is Nothing) Then
                    mInstance = New UnresolvedValue
                End If

                Return mInstance
            End SyncLock
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property ValueType As ValueTypes
        Get
            ' It reports the same ValueTypes.Empty as EmptyValue, so callers tell the two apart by
            ' IsResolved or by instance, not by ValueType.
            Return ValueTypes.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property IsEmpty As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Starts as False and no code in this class changes it, so IsResolved always reads False.
    ''' </summary>
    Private _IsResolved As Boolean = False
    Public Overrides ReadOnly Property IsResolved As Boolean
        Get
            Return _IsResolved
        End Get
    End Property

    Public Overrides Function GetValue() As Object
        Throw New UnresolvedValueException
    End Function
End Class
