' Translates task key object names into display names, using a resource manager and a culture
' fixed at construction. When no translation is found, it falls back through an overridable hook.
Imports RnD.Common
Imports System.Globalization
Imports System.Resources

Namespace Task

    Public Class TaskKeyConfigurationTranslator : Implements ITaskKeyConfigurationTranslator

        Dim mResource As ResourceManager
        Dim mCultureInfo As CultureInfo

        Public Sub New(ByVal aResource As ResourceManager, ByVal aCultureInfo As CultureInfo)
            mResource = aResource
            mCultureInfo = aCultureInfo
        End Sub


        Public Function GetObjectDisplayName(ByVal aPropertyName As String) As String Implements ITaskKeyConfigurationTranslator.GetObjectDisplayName
            Try
                ' Keys get the prefix "TaskKeysObjects.", so the name "Sample" is looked up as
                ' "TaskKeysObjects.Sample".
                Dim lDisplayName As String = Me.mResource.GetString($"TaskKeysObjects.{aPropertyName}", Me.mCultureInfo)
                If lDisplayName Is Nothing Then Return OnPropertyNotFound(aPropertyName)
                Return lDisplayName
            Catch ex As Exception
                Return OnPropertyNotFound(aPropertyName)
            End Try
        End Function

        ''' <summary>
        ''' By default this returns the raw name unchanged, and subclasses can override it to supply
        ''' a different fallback.
        ''' </summary>
        Public Overridable Function OnPropertyNotFound(ByVal aPropertyName As String) As String
            Return aPropertyName
        End Function
    End Class

End Namespace
