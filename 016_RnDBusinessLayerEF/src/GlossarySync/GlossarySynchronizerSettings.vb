' Returns the displayed names of the target databases configured for one glossary synchronization
' source connection. The suite configuration is read anew on each call, and the source connection
' is looked up by its displayed name. Each of its target elements then contributes its Displayed
' value, in configuration order. A missing configuration or an unknown source name is logged and
' raised as a BusinessException, while an empty name or an absent target collection yields an
' empty list.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces.GlossarySync
Imports RnD.Common
Imports RnD.Common.Configuration
Imports RnD.Common.Exceptions

Namespace GlossarySync
    Public Class GlossarySynchronizerSettings
        Implements IGlossarySynchronizerSettings
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger("RnD.Glossary.Sync")

        Public Function GetTargetDatabases(ByVal aSourceDisplayedConnectionName As String) As List(Of String) Implements IGlossarySynchronizerSettings.GetTargetDatabases
            Dim lTargetDatabases As New List(Of String)
            ' A null or empty source name skips every lookup and returns the empty list, with
            ' nothing logged.
            If Not String.IsNullOrEmpty(aSourceDisplayedConnectionName) Then
                Dim lConfig = RnDSuiteConfiguration.ReadConfiguration()
                If lConfig Is Nothing Then
                    Log.ErrorFormat("There is no configuration provided for the Glossary Synchronization Module in the web.config.")
                    Throw New BusinessException("There is no configuration provided for the Glossary Synchronization Module in the web.config.")
                End If
                Dim lConnection = lConfig.GlossarySync.Connections(aSourceDisplayedConnectionName)
                If lConnection Is Nothing Then
                    Log.ErrorFormat(String.Format("The given source connection {0} is not defined in the configuration.", aSourceDisplayedConnectionName))
                    Throw New BusinessException(String.Format("The given source connection {0} is not defined in the configuration.", aSourceDisplayedConnectionName))
                End If
                Dim lTargetConnectionCollection = lConnection.TargetConnections
                ' Having no targets is only a warning, so callers get an empty list instead of an
                ' exception.
                If lTargetConnectionCollection Is Nothing Then
                    Log.WarnFormat("No target connection specified")
                    Return lTargetDatabases
                End If
                For Each lTargetConnection As Global.RnD.Common.Configuration.Sections.GlossarySync.TargetConnectionElement In lTargetConnectionCollection
                    lTargetDatabases.Add(lTargetConnection.Displayed)
                Next
                Log.InfoFormat(String.Format("{0} target connection strings found", lTargetConnectionCollection.Count))
            End If
            Return lTargetDatabases
        End Function
    End Class
End Namespace
