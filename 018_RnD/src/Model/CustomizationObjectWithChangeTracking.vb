' Adds opt-in change recording on top of CustomizationObject. While tracking is on, each
' ValueChanged call stores the latest value under its property name in a dictionary, which is
' exposed as IHasChangeTracking.ChangeSet. Tracking starts off, and the dictionary is only created
' the first time tracking is enabled, so ChangeTrackingEnabled must be set to True before any
' change is kept. Subclasses can react to each toggle by overriding ChangeTrackingStateChanged.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.BaseTypes
Imports System

Namespace Model
    Public MustInherit Class CustomizationObjectWithChangeTracking(Of TType As {Class, IBaseDTO}, TEntity As {Class, IEntity})
        Inherits CustomizationObject(Of TType, TEntity)
        Implements IHasChangeTracking

        Public Property DataLayerSyncronizationEnabled As Boolean = True Implements Global.RnD.Model.BaseTypes.ISynchronizable.DataLayerSyncronizationEnabled

        Protected Sub New()
            MyBase.New()
            DataLayerSyncronizationEnabled = True
        End Sub

        Public Sub New(aDTO As TType, api As API.IAPI)
            MyBase.New(aDTO, api)
            DataLayerSyncronizationEnabled = True
        End Sub

        Private mChangeTrackingEnabled As Boolean = False

        ''' <summary>
        ''' Later values overwrite earlier ones for the same name, for example "Name" set to "a"
        ''' then "b" leaves one entry holding "b". Calls made while tracking is off are dropped, not
        ''' queued.
        ''' </summary>
        Friend Sub ValueChanged(aPropName As String, aValue As Object)
            If mChangeTrackingEnabled Then
                Me.mChangeSet(aPropName) = aValue
            End If
        End Sub

        ''' <summary>
        ''' Stays Nothing until tracking is first enabled, so readers of ChangeSet may receive
        ''' Nothing.
        ''' </summary>
        Protected Property mChangeSet As Dictionary(Of String, Object) Implements BaseTypes.IHasChangeTracking.ChangeSet

        Private Sub IHasChangeTracking_ValueChange(aPropName As String, aValue As Object) Implements BaseTypes.IHasChangeTracking.ValueChange
            Me.ValueChanged(aPropName, aValue)
        End Sub

        ''' <summary>
        ''' May be implemented by sub-classes. This will be called after the ChangeTrackingEnabled property has been set.
        ''' </summary>
        ''' <param name="aEnabled">
        ''' True if Change Tracking has been enabled
        ''' False if change tracking has been disabled
        ''' </param>
        Friend Overridable Sub ChangeTrackingStateChanged(aEnabled As Boolean)
        End Sub

        Public Property ChangeTrackingEnabled As Boolean Implements IHasChangeTracking.ChangeTrackingEnabled
            Get
                Return mChangeTrackingEnabled
            End Get
            Set(value As Boolean)
                ' Once created, the dictionary is never cleared here, so disabling and re-enabling
                ' keeps the entries recorded earlier.
                If mChangeSet Is Nothing Then
                    If value Then mChangeSet = New Dictionary(Of String, Object)
                End If
                mChangeTrackingEnabled = value
                ' The hook runs after the flag is stored and fires even when the value did not
                ' actually change.
                ChangeTrackingStateChanged(value)
            End Set
        End Property

    End Class
End Namespace
