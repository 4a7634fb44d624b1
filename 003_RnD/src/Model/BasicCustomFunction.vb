' Adds to BaseCustomFunction an IAPI handle that is kept from construction and exposed read-only
' through API. The base constructor runs first.
Imports RnD.API

Namespace Model
Public MustInherit Class BasicCustomFunction
    Inherits BaseCustomFunction

#Region "Fields"
    Private ReadOnly mAPI As IAPI
#End Region

#Region "Constructor"
    Public Sub New(ByVal aAPI As IAPI)
        mAPI = aAPI
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property API As IAPI
        Get
            Return mAPI
        End Get
    End Property
#End Region

End Class
End Namespace
