' Builds the request business object on a given session and gives all instances one shared logger,
' which the shared constructor creates once.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Model.EF

Namespace Request
Partial Friend Class Request
    Inherits BusinessObject
    Implements IRequest

    Private Shared Log As LorriVio.Logger.ILog
    Shared Sub New()
        Log = LogManager.GetLogger(GetType(Request))
    End Sub

    ''' <summary>
    ''' The session goes unchanged to the BusinessObject constructor; this constructor sets nothing
    ''' else.
    ''' </summary>
    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

End Class
End Namespace
