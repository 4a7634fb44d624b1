Imports System.Configuration

Namespace Configuration

    ''' <summary>
    ''' The event manager's own configuration section, "eventManager" in the host's config file:
    ''' &lt;eventManager eventManagerName="..." isHistoryEnabled="true" useActionsOnManualStatusChange="false" /&gt;.
    ''' Without the section the defaults below apply.
    ''' </summary>
    Public Class EventManagerConfiguration
        Inherits ConfigurationSection

        Public Const SectionName As String = "eventManager"

        Private Shared ReadOnly sInstance As New Lazy(Of EventManagerConfiguration)(
            Function() If(TryCast(ConfigurationManager.GetSection(SectionName), EventManagerConfiguration), New EventManagerConfiguration()))

        ''' <summary>
        ''' The section read once from the configuration file.
        ''' </summary>
        Public Shared ReadOnly Property Instance As EventManagerConfiguration
            Get
                Return sInstance.Value
            End Get
        End Property

        ''' <summary>
        ''' Written into EVMGR_NAME of every event this event manager raises.
        ''' </summary>
        <ConfigurationProperty("eventManagerName", DefaultValue:="EventManager")>
        Public ReadOnly Property EventManagerName As String
            Get
                Return CStr(Me("eventManagerName"))
            End Get
        End Property

        ''' <summary>
        ''' Whether the sessions of the event manager write history.
        ''' </summary>
        <ConfigurationProperty("isHistoryEnabled", DefaultValue:=True)>
        Public ReadOnly Property IsHistoryEnabled As Boolean
            Get
                Return CBool(Me("isHistoryEnabled"))
            End Get
        End Property

        ''' <summary>
        ''' Whether a manual status change runs the transition's custom actions.
        ''' </summary>
        <ConfigurationProperty("useActionsOnManualStatusChange", DefaultValue:=False)>
        Public ReadOnly Property UseActionsOnManualStatusChange As Boolean
            Get
                Return CBool(Me("useActionsOnManualStatusChange"))
            End Get
        End Property

    End Class

End Namespace
