Imports RnD.Common
Imports System.Globalization
Imports System.Resources

Namespace Task

    Public Class TaskKeyPropertyDisplayValueMapper : Implements ITaskKeyPropertyDisplayValueMapper

        Dim mResource As ResourceManager
        Dim mCultureInfo As CultureInfo

        Public Sub New(ByVal aResource As ResourceManager, ByVal aCultureInfo As CultureInfo)
            mResource = aResource
            mCultureInfo = aCultureInfo
        End Sub

        ''' <summary>
        ''' Uses the property name itself as the resource key, with no prefix. If the key is missing or
        ''' the lookup throws, the untranslated name is returned.
        ''' </summary>
        Public Function Map(aPropertyName As String) As String Implements ITaskKeyPropertyDisplayValueMapper.Map
            Try
                Return If(Me.mResource.GetString(aPropertyName, Me.mCultureInfo), aPropertyName)
            Catch ex As Exception
                Return aPropertyName
            End Try
        End Function

    End Class

End Namespace
