''' <summary>
''' Keeps planning settings (a date range, a simulate flag and a schedule group) separately for each
''' thread behind shared properties. Each property reads or writes a CacheContainer that ThreadLocal
''' creates the first time that thread touches it, so a value set on one thread is invisible to
''' others, and a thread that has set nothing reads defaults (Date.MinValue, False, Nothing).
''' </summary>
Public Class PlannerThreadLocalCache
    Private Shared ReadOnly gCache As New Threading.ThreadLocal(Of CacheContainer)(Function() New CacheContainer)

    Public Shared Property FromDate As Date
        Set(value As Date)
            gCache.Value.FromDate = value
        End Set
        Get
            Return gCache.Value.FromDate
        End Get
    End Property

    Public Shared Property ToDate As Date
        Set(value As Date)
            gCache.Value.ToDate = value
        End Set
        Get
            Return gCache.Value.ToDate
        End Get
    End Property

    Public Shared Property Simulate As Boolean
        Set(value As Boolean)
            gCache.Value.Simulate = value
        End Set
        Get
            Return gCache.Value.Simulate
        End Get
    End Property

    Public Shared Property ScheduleGroup As String
        Set(value As String)
            gCache.Value.ScheduleGroup = value
        End Set
        Get
            Return gCache.Value.ScheduleGroup
        End Get
    End Property
End Class

Public Class CacheContainer
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property Simulate As Boolean
    Public Property ScheduleGroup As String
End Class
