Namespace Common

    ''' <summary>
    ''' The glossary synchronisation's log, written through the product's logger.
    ''' </summary>
    Public NotInheritable Class Logger

        Private Shared ReadOnly mInstance As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(Logger))

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Instance As LorriVio.Logger.ILog
            Get
                Return mInstance
            End Get
        End Property

    End Class

End Namespace
