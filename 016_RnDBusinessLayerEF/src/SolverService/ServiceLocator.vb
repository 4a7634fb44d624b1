Imports Ninject
Imports Ninject.Extensions.Xml
Imports Ninject.Syntax
Imports LorriVio.SolverWrapper.Common.Interfaces
Imports RnD.BusinessLayer.EF.Extensions

Namespace SolverService

  ''' <summary>
  ''' This class is to be used if you are not using Ninject Bootstrapper.
  ''' In that case all you need is to call: ServiceLocator.Instance().GetSolver()
  ''' </summary>
  Public Class ServiceLocator

    Dim Shared sInstance As RnD.BusinessLayer.EF.SolverService.ServiceLocator
    Dim Shared ReadOnly sSyncRoot As New Object
    Private ReadOnly mKernel As IKernel
    Private ReadOnly mXmlLoaded As Boolean = True

    Private Sub New()
      ' Automatic extension loading is off, so the XML module has to be passed in explicitly.
      Dim settings = New NinjectSettings With {.LoadExtensions = False}
      mKernel = New StandardKernel(settings, New XmlExtensionModule)
      'try loading the configuration from the extension
      Try
        ' An XmlException here is swallowed, and GetSolver then returns Nothing instead of
        ' failing.
        mKernel.Load("SolverIoCSupport/serviceLocatorConfiguration.xml")
        mXmlLoaded = True
      Catch ex As System.Xml.XmlException
        mXmlLoaded = False
      End Try
    End Sub

    Public Shared Function Instance() As RnD.BusinessLayer.EF.SolverService.ServiceLocator
      ' Double-checked locking, so only the first caller builds the kernel and later calls skip
      ' the lock.
      If sInstance Is Nothing Then
        SyncLock sSyncRoot
          If sInstance Is Nothing Then
            sInstance = New RnD.BusinessLayer.EF.SolverService.ServiceLocator
          End If

        End SyncLock
      End If
      Return sInstance

    End Function

    Friend Function GetSolver() As IRDnLSolver
      If Not mXmlLoaded Then
        Return Nothing
      End If
      Return mKernel.Get(Of IRDnLSolver)
    End Function

  End Class
End Namespace
