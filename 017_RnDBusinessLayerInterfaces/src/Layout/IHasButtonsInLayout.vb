Namespace Layout

    ''' <summary>
    ''' Implemented by layout configurations that have buttons. The buttons themselves come from
    ''' ILayoutConfiguration.GetSupportedButtonConfigurations; this interface only says they exist.
    ''' </summary>
    Public Interface IHasButtonsInLayout
    End Interface

End Namespace
