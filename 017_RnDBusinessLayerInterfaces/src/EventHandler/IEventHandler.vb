Namespace EventHandler
    ''' <summary>
    ''' Takes no arguments and returns nothing. Callers cannot pass a batch or learn how many events
    ''' were handled.
    ''' </summary>
    Public Interface IEventHandler
        ''' <summary>
        ''' Process unprocessed events from database
        ''' </summary>
        Sub Process()

    End Interface
End Namespace
