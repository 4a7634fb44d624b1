''' <summary>
''' Class that holds the session id and the connection name
''' </summary>
Public Class ClientSessionIdentifier

    Private ReadOnly mId As Guid = Guid.Empty

    Private ReadOnly mConnectionName As String = Nothing

    ''' <summary>
    ''' The checks reject an empty Guid and a Nothing, empty or whitespace-only name, so every
    ''' constructed instance has both fields set; Equals and GetHashCode depend on mConnectionName
    ''' never being Nothing.
    ''' </summary>
    Public Sub New(aId As Guid, aConnectionName As String)
        If aId = Guid.Empty Then
            Throw New ArgumentException("Invalid session identifier!")
        End If
        If String.IsNullOrWhiteSpace(aConnectionName) Then
            Throw New ArgumentException("Invalid connection name!")
        End If

        mId = aId
        mConnectionName = aConnectionName
    End Sub

    Public ReadOnly Property Id() As Guid
        Get
            Return mId
        End Get
    End Property

    Public ReadOnly Property ConnectionName As String
        Get
            Return mConnectionName
        End Get
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        Dim i = TryCast(obj, ClientSessionIdentifier)
        ' TryCast yields Nothing for any other type, giving False; otherwise both the Guid and the
        ' ordinal, case-sensitive connection name must match.
        Return If(i Is Nothing, False, i.mId.Equals(mId) AndAlso i.mConnectionName.Equals(mConnectionName))
    End Function

    Public Overrides Function ToString() As String
        ' The result has the form "<hyphenated guid>@<connection name>".
        Return $"{mId.ToString}@{mConnectionName}"
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The two hash codes are combined with bitwise And, so equal instances always hash the
        ' same.
        Return mId.GetHashCode And mConnectionName.GetHashCode
    End Function

End Class
