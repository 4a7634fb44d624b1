Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports Xunit

Public Class Part016EventDataTests

    ''' <summary>
    ''' An event without an object id is written to either event table with an empty OBJECT_ID
    ''' and is read back from that row with no object id.
    ''' </summary>
    <Fact>
    Public Sub AnEventWithoutObjectIdIsReadBackFromBothEventTables()
        Dim lEvent As New EventData With {.ObjectType = ObjectType.Request, .EventType = EventType.Add}

        Assert.Null(CType(CType(lEvent, RndvEv), EventData).ObjectId)
        Assert.Null(CType(CType(lEvent, RndvEvTimed), EventData).ObjectId)
    End Sub

End Class
