' Gives callers the SCC business object factory on first use. The factory is resolved once through
' the service locator for this object's session and then kept.
Imports Ninject

Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.SCC
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF

Namespace Factory

    Public Class SCCIoCContainer

        Inherits BusinessObject

        Public Sub New(aSession As ISession(Of RnDConnection))

            MyBase.New(aSession)

        End Sub

        Private mSCCFactory As ISCCBusinessObjectFactory = Nothing

        Public ReadOnly Property Instance() As ISCCBusinessObjectFactory
            Get
                ' The factory is tied to the session held by the base class. Each container
                ' instance therefore caches its own factory.
                If mSCCFactory Is Nothing Then mSCCFactory = ServiceLocator.ServiceLocator.Instance().GetSCCFactory(Me.Session)
                Return mSCCFactory
            End Get
        End Property

    End Class
End Namespace
