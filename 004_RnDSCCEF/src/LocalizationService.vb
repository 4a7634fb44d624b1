Imports System.Globalization

''' <summary>
''' Texts of the file-based resource sets in the folder named by the "Resources" app setting
''' (the folder the business layer's translated exceptions come from).
''' </summary>
Friend NotInheritable Class LocalizationService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The text stored under aKey in the resource set aResourceName for the current UI culture;
    ''' the key itself when the set, the folder setting or the key is missing.
    ''' </summary>
    Friend Shared Function GetExceptionTranslation(ByVal aResourceName As String, ByVal aKey As String) As String
        Try
            Dim lManager = Resources.ResourceManager.CreateFileBasedResourceManager(aResourceName,
                Environment.ExpandEnvironmentVariables(Configuration.ConfigurationManager.AppSettings.Get("Resources")), Nothing)
            Return If(lManager.GetString(aKey, CultureInfo.CurrentUICulture), aKey)
        Catch ex As Exception
            Return aKey
        End Try
    End Function

End Class
