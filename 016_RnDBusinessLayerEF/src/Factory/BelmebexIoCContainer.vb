' Lazily gets the Belmebex business object factory from the service locator for the session given
' to the constructor, and caches it on this instance.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF

Namespace Factory

    Public Class BelmebexIoCContainer

        Inherits BusinessObject

        Public Sub New(aSession As ISession(Of RnDConnection))

            MyBase.New(aSession)

        End Sub

        Private mBelmebexFactory As IBelmebexBusinessObjectFactory = Nothing

        Public ReadOnly Property Instance() As IBelmebexBusinessObjectFactory
            Get
                ' The first read asks the service locator using the base class's session. Later
                ' reads return the cached factory as long as it is not Nothing.
                If mBelmebexFactory Is Nothing Then mBelmebexFactory = ServiceLocator.ServiceLocator.Instance().GetBelmebexFactory(Me.Session)
                Return mBelmebexFactory
            End Get
        End Property

    End Class
End Namespace
