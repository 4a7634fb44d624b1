' Finds user profiles and users by numeric key in an Entity Framework context, taken either from a
' session or given directly; in the latter case mSession stays Nothing.
Imports System.Linq
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax

Namespace AccessRight

Public Class AuthenticationInfo
    Public mSession As ISession(Of RnDConnection)
    Public mContext As RnDConnection


    Public Sub New(aSession As ISession(Of RnDConnection))
        mSession = aSession
        mContext = aSession.Context
    End Sub
    Public Sub New(aContenxt As RnDConnection)
        mContext = aContenxt
    End Sub

    Public Function TryGetUserProfile(aUP As Decimal) As RndvUp
        ' Local holds the entities the context already tracks, including unsaved ones. The
        ' database is queried only when nothing there matches, and Nothing is returned if neither
        ' search finds one.
        Dim lUP = mContext.RndvUp.Local.FirstOrDefault(Function(x) x.UP = aUP)
        If lUP Is Nothing Then
            lUP = mContext.RndvUp.FirstOrDefault(Function(x) x.UP = aUP)
        End If
        Return lUP
    End Function
    Public Function TryGetUser(aUS As Decimal) As RndvUs
        Dim lUS = mContext.RndvUs.Local.FirstOrDefault(Function(x) x.US = aUS)
        If lUS Is Nothing Then
            lUS = mContext.RndvUs.FirstOrDefault(Function(x) x.US = aUS)
        End If
        Return lUS
    End Function
End Class
End Namespace
