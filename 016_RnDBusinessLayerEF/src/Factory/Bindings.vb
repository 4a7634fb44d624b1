' Registers SessionFactory as the type Ninject builds for each ISessionFactory request.
Imports Ninject.Modules

Namespace Factory
Public Class Bindings
    Inherits NinjectModule

    Public Overrides Sub Load()
        Bind(Of Interfaces.ISessionFactory)().To(Of Factory.SessionFactory)()
    End Sub
End Class
End Namespace
