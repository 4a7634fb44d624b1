' Resolves business-layer services from a Ninject kernel whose bindings are loaded from an XML
' file. One lazily created instance owns the kernel. Each getter asks the kernel for an interface
' and passes the given factory or session as a named constructor argument, so the bound class
' receives it.
Imports Ninject
Imports Ninject.Parameters
Imports RnD.BusinessLayer.Interfaces.Lock
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Implementation

Namespace ServiceLocator
Public Class ServiceLocator

    Private Sub New()
        Dim ninjectSettings As New NinjectSettings()
        ' Automatic extension loading is off, so the XML module has to be handed to the kernel
        ' directly.
        ninjectSettings.LoadExtensions = False

        ' Create the kernel with the settings
        mKernel = New StandardKernel(ninjectSettings, New Ninject.Extensions.Xml.XmlExtensionModule())

        ' Every interface requested by the getters below must be bound in this file.
        mKernel.Load("BusinessLayerIoCSupport/serviceLocatorConfiguration.xml")

    End Sub

    Private Shared sInstance As ServiceLocator
    Private ReadOnly mKernel As IKernel

    ''' <summary>
    ''' Uses double-checked locking. The outer test skips the lock once the instance exists, and the
    ''' inner test stops a thread that waited on the lock from building a second kernel.
    ''' </summary>
    Public Shared Function Instance() As ServiceLocator
        If sInstance Is Nothing Then
            SyncLock sSyncRoot
                If sInstance Is Nothing Then
                    sInstance = New ServiceLocator()
                End If
            End SyncLock
        End If

        Return sInstance
    End Function

    Private Shared ReadOnly sSyncRoot As New Object()

    Friend Function GetFactory(aBusinessObjectFactory As Factory.BusinessObjectFactory) As ICustomizationObjectFactory
        ' Ninject matches a ConstructorArgument by parameter name, so the bound class's
        ' constructor must call this parameter aBusinessObjectFactory.
        Return mKernel.Get(Of ICustomizationObjectFactory)(New ConstructorArgument("aBusinessObjectFactory", aBusinessObjectFactory))
    End Function

    Friend Function GetGlossarySynchronizer() As Global.RnD.BusinessLayer.Interfaces.GlossarySync.IGlossarySynchronizer
        Return mKernel.Get(Of Global.RnD.BusinessLayer.Interfaces.GlossarySync.IGlossarySynchronizer)()
    End Function

    Friend Function GetBelmebexFactory(aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection)) As Global.RnD.BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory

        ' The session is passed under the name aSession, so the bound factory's constructor must
        ' use that parameter name.
        Return mKernel.Get(Of Global.RnD.BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory)(New ConstructorArgument("aSession", aSession))

    End Function

    Friend Function GetSCCFactory(aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection)) As Global.RnD.BusinessLayer.Interfaces.SCC.ISCCBusinessObjectFactory

        Return mKernel.Get(Of Global.RnD.BusinessLayer.Interfaces.SCC.ISCCBusinessObjectFactory)(New ConstructorArgument("aSession", aSession))

    End Function

    Friend Function GetFWBFactory(aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection)) As Global.RnD.BusinessLayer.Interfaces.FWB.Factory.IFWBBusinessObjectFactory
        ' Perform call to kernel to obtain the factory
        Return mKernel.Get(Of Global.RnD.BusinessLayer.Interfaces.FWB.Factory.IFWBBusinessObjectFactory)(New ConstructorArgument("aSession", aSession))
    End Function

End Class
End Namespace
