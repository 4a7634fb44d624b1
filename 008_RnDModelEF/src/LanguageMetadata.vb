Imports System.Reflection
Imports RnD.Common.MetaData

Friend Class LanguageMetadata


#Region "Data"

    ''' <summary>
    ''' Shared, so every instance locks on the same object.
    ''' </summary>
    Private Shared Property mSyncLock As Object = New Object


#End Region

    Private Shared mInitialized As Boolean

    ''' <summary>
    ''' Fills LanguageMetadataCache once for every localizable entity of the model: its localizable
    ''' properties (those stored in a X_MAIN column beside X) and the same-named properties of its
    ''' language entity (the type named after it with "Lang" appended).
    ''' </summary>
    Friend Shared Sub InitializedLanguageMetadata()
        SyncLock mSyncLock
            If mInitialized Then Return
            Dim lFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
            For Each lType As Type In GetType(LanguageMetadata).Assembly.GetTypes().Where(Function(x) GetType(IHasLanguageEntity).IsAssignableFrom(x) AndAlso x.IsClass AndAlso Not x.IsAbstract)
                Dim lProperties As PropertyInfo() = lType.GetProperties(lFlags)
                Dim lLocalizable As List(Of PropertyInfo) = lProperties.Where(Function(p) lProperties.Any(Function(m) m.Name = p.Name & DataLocalization.LanguageCreator.MainPropertySuffix)).ToList()
                LanguageMetadataCache.LocalizableProperties.TryAdd(lType.Name, lLocalizable)
                Dim lLanguageType As Type = lType.Assembly.GetType(lType.FullName & "Lang")
                If lLanguageType IsNot Nothing Then
                    Dim lLanguageProperties As PropertyInfo() = lLanguageType.GetProperties(lFlags)
                    LanguageMetadataCache.LocalizableLanguageProperties.TryAdd(lType.Name, lLocalizable.Select(Function(p) lLanguageProperties.FirstOrDefault(Function(l) l.Name = p.Name)).Where(Function(l) l IsNot Nothing).ToList())
                End If
            Next
            mInitialized = True
        End SyncLock
    End Sub

End Class
