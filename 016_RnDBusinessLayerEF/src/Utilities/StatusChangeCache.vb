' Keeps one process-wide, lazily created cache of SpecLifeCycleInfo per life cycle id and version,
' keyed by the text "id_version"; entries are never replaced or removed.
Imports RnD.Common

Namespace Utilities
Public Class StatusChangeCache

    Private Shared _instance As StatusChangeCache
    
    Private Sub New()
        _objects = New Dictionary(Of String, SpecLifeCycleInfo)()
    End Sub

    Public Shared ReadOnly Property Instance() As StatusChangeCache
        Get
            If _instance Is Nothing Then
                _instance = New StatusChangeCache()
            End If
            Return _instance
        End Get
    End Property

    Public Function TryGet(aLifeCycleId As Decimal, aLifeCycleVersion As Decimal) As SpecLifeCycleInfo

        ' Id 12 and version 3 give the key "12_3"; Contains and Add build the same key, so all
        ' three must keep this format.
        Dim key As String = String.Concat(aLifeCycleId.ToString(), "_", aLifeCycleVersion.ToString())
        If _objects.ContainsKey(key) Then
            Return _objects(key)
        Else
            Return Nothing
        End If
    End Function

    Public Function Contains(aLifeCycleId As Decimal, aLifeCycleVersion As Decimal) As Boolean

        Dim key As String = String.Concat(aLifeCycleId.ToString(), "_", aLifeCycleVersion.ToString())
        Return _objects.ContainsKey(key)
    End Function

    Public Sub Add(aLifeCycleId As Decimal, aLifeCycleVersion As Decimal, aObject As SpecLifeCycleInfo)

        Dim key As String = String.Concat(aLifeCycleId.ToString(), "_", aLifeCycleVersion.ToString())
        ' The first entry for a key wins; a later Add with the same id and version is silently
        ' ignored.
        If Not _objects.ContainsKey(key) Then
            _objects.Add(key, aObject)
        End If
    End Sub

    Private _objects As Dictionary(Of String, SpecLifeCycleInfo)
End Class
End Namespace
