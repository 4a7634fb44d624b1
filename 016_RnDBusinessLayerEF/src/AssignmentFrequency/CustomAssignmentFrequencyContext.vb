' Resolves a company customization object for a source entity on demand. The caller sets a mapper
' and a source object. ContextResolver then maps the source into a fresh TDest and asks the
' session's customization factory for a TCust instance. With caching on, which is the default, the
' first instance resolved is kept and returned on later calls, even after the source object
' changes. Dispose clears the session, cache, source and mapper references.
Imports System
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model
Imports RnD.Model.EF

Namespace AssignmentFrequency
    ''' <summary>
    ''' Здесь объект всегда указывает на объект инстанса
    ''' кастомизации от компании.
    ''' </summary>
    Friend Class CustomAssignmentFrequencyContext(Of TSource, TDest As {New, IBaseDTO}, TCust As IStandardCustomizationObject)
        Implements IDisposable

        Private ReadOnly mCacheContext As Boolean
        Private mSession As ISession(Of RnDConnection)
        Private mCachedContext As TCust
        Private mContextSource As TSource
        Private mMapper As Action(Of TSource, TDest)
        Friend ContextResolver As Func(Of IStandardCustomizationObject) = AddressOf GetCustomizationContextForFactor
        Friend Sub New(aSession As ISession(Of RnDConnection), Optional aCacheContext As Boolean = True)
            mSession = aSession
            mCacheContext = aCacheContext
        End Sub

        ''' <summary>
        ''' Returns Me so the call can be chained onto construction.
        ''' </summary>
        Friend Function SetMapper(aMapper As Action(Of TSource, TDest)) As CustomAssignmentFrequencyContext(Of TSource, TDest, TCust)

            mMapper = aMapper
            Return Me
        End Function

        Friend Sub SetContextSourceObject(aObject As TSource)
            mContextSource = aObject
        End Sub
        Private Function GetCustomizationContextForFactor() As IStandardCustomizationObject
            If mCachedContext IsNot Nothing Then Return mCachedContext
            Dim lDest As New TDest
            ' SetMapper and SetContextSourceObject must run before the first resolve; otherwise
            ' mMapper is Nothing and this call throws.
            mMapper(mContextSource, lDest)
            Dim lRes = mSession.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of TCust)(lDest)
            If mCacheContext Then mCachedContext = lRes
            Return lRes
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mSession = Nothing
            mCachedContext = Nothing
            mContextSource = Nothing
            mMapper = Nothing
        End Sub
    End Class
End Namespace
