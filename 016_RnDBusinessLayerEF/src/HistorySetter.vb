Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

''' <summary>
''' Shared base of the history setters below. It adds no state and only hands the session on to
''' BusinessObject, so each setter works in the caller's session.
''' </summary>
Public MustInherit Class HistorySetter
    Inherits BusinessObject

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

End Class


Partial Public Class UpdatePpsgCellHistorySetter
    Inherits HistorySetter
    Implements IHistorySetter

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub


End Class


Partial Public Class UpdatePpsgRowHistorySetter
    Inherits HistorySetter
    Implements IHistorySetter

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

End Class


Partial Public Class NewPpsgCellHistorySetter
    Inherits HistorySetter
    Implements IHistorySetter


    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

End Class
