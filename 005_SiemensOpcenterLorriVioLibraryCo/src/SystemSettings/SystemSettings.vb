' Reads one named setting's value from the RndvSystem rows of the given database context, and
' throws instead of returning Nothing when no row has that name.
Imports System.Reflection
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common
Imports RnD.Model.EF

Namespace SystemSettings
Public Class SystemSettings

    Public Shared Function GetSystemSetting(aSettingName As String, ByVal aDatabaseContext As RnDConnection) As String
        Dim lResponse As String

        ' The query is deferred, so Any and FirstOrDefault each evaluate it separately against the
        ' context.
        Dim lSystemSettingQuery = From lSystemSettingrec In aDatabaseContext.RndvSystem
                                  Where lSystemSettingrec.SETTING_NAME = aSettingName

        If lSystemSettingQuery.Any Then
            ' If several rows share the name, the first row returned supplies the value.
            lResponse = lSystemSettingQuery.FirstOrDefault.SETTING_VALUE
        Else
            Throw New Exception(String.Format("Setting {0} not defined in RndvSystem. " &
                                              "Define the missing setting to correct (InstallRndvSystemSettings.sql)",
                                              aSettingName))
        End If

        Return lResponse

    End Function

End Class
End Namespace
