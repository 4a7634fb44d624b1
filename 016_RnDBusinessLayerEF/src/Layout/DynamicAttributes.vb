Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' The dynamic attributes of a layout's columns, created lazily by Layout with its session.
    ''' </summary>
    Public Class DynamicAttributes
        Inherits SessionObject

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

    End Class
End Namespace
