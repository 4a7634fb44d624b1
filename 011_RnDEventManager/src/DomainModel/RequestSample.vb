' Wraps a sample reached through one request-sample link entity: the link's sample goes to the
' base constructor, and the link's request becomes the only request this object reports. Both
' request properties build their values lazily on first read and cache them.
Imports LorriVio.Logger
Imports RnD.BusinessLayer
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Model.EF

Namespace DomainModel
  Public Class RequestSample
    Inherits Sample

    Private mRequest As Request

    Private mRequests As List(Of Request)

    Private ReadOnly mRequestSample As RndvRqSc

#Region "Ctors"

    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aRequestSample As RndvRqSc)
      MyBase.New(aSession, aRequestSample.RndvSc)
      mRequestSample = aRequestSample
    End Sub


#End Region

    Public ReadOnly Property Request As Request
      Get
        If mRequest Is Nothing Then
          mRequest = New Request(Session, mRequestSample.RndvRq)
        End If
        Return mRequest
      End Get
    End Property

    ''' <summary>
    ''' Overrides the base lookup, which collects every request linked to the sample's SC, so a
    ''' sample reached from one request lists only that request.
    ''' </summary>
    Public Overrides ReadOnly Property Requests As List(Of Request)
      Get
        If mRequests Is Nothing Then
          mRequests = New List(Of Request)
          mRequests.Add(Request)
        End If
        Return mRequests
      End Get
    End Property

  End Class
End Namespace
