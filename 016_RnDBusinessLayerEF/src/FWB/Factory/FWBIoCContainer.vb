Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace FWB.Factory
''' <summary>
''' Used to ensure that factories are using same session
''' </summary>
Public Class FWBIoCContainer
    Inherits BusinessObject

#Region "Members"
    Private mFWBFactory As IFWBBusinessObjectFactory = Nothing
#End Region


    ''' <summary>
    ''' Initializes a new instance of the <see cref="FWBIoCContainer"/> class.
    ''' </summary>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Created lazily from this object's Session and then cached, so every factory handed out
    ''' through one container is bound to that same session.
    ''' </summary>
    Public ReadOnly Property Instance() As IFWBBusinessObjectFactory
        Get
            If mFWBFactory Is Nothing Then
                mFWBFactory = ServiceLocator.ServiceLocator.Instance().GetFWBFactory(Session)
            End If
            Return mFWBFactory
        End Get
    End Property 
End Class
End Namespace
