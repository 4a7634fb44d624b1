' Holds one shared ISessionFactory, resolved once from a Ninject kernel that loads this assembly's
' modules, such as Bindings. Later reads return the same instance.
Imports Ninject
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Factory
Public NotInheritable Class SessionFactoryLocator

    Private Shared ReadOnly sKernel As IKernel = Nothing

    Shared Sub New()
        ' Activates the Ninject Kernel
        sKernel = New StandardKernel()
        sKernel.Load(System.Reflection.Assembly.GetExecutingAssembly())
    End Sub

    Private Shared sFactory As ISessionFactory = Nothing
    Private Shared ReadOnly sFactorySyncObject As Object = New Object

    Public Shared ReadOnly Property Factory() As ISessionFactory
        Get
            ' The outer test skips the lock once the factory is set; the inner test stops two
            ' threads that both saw Nothing from resolving twice.
            If sFactory Is Nothing Then
                SyncLock sFactorySyncObject
                    If sFactory Is Nothing Then
                        sFactory = sKernel.Get(Of ISessionFactory)()
                    End If
                End SyncLock
            End If

            Return sFactory
        End Get
    End Property

    ''' <summary>
    ''' Do not allow this class to be instantiated
    ''' </summary>
    Private Sub New()
    End Sub

End Class
End Namespace
