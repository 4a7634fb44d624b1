Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace Utils
    ''' <summary>
    ''' Removes a specification, its info cards and its info fields from the session's context.
    ''' Only marks rows as deleted; nothing here calls SaveChanges, so the caller commits or
    ''' discards the whole removal. Access rights are removed by the separate *AccessRights
    ''' methods, after the content was saved.
    ''' </summary>
    Public Class DeleteSpecificationUtils
        Inherits SessionObject

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Sub DeleteSpecification(aRndvSp As RndvSp)
            ' Copied to lists first, because removing rows changes these navigation collections.
            For Each lRndvSpIc In aRndvSp.RndvSpIcs.ToList()
                DeleteInfoCard(lRndvSpIc)
            Next

            Session.Context.RndvSpAu.RemoveRange(aRndvSp.RndvSpAu.ToList())
            Session.Context.RndvSpLang.RemoveRange(aRndvSp.RndvSpLang.ToList())

            ' The specification goes last, after all rows that depend on it.
            Session.Context.RndvSp.Remove(aRndvSp)
        End Sub

        Public Sub DeleteInfoCard(aRndvSpIc As RndvSpIc)
            ' Fields are removed before their card.
            For Each lRndvSpIi In aRndvSpIc.RndvSpIis.ToList()
                DeleteInfoField(lRndvSpIi)
            Next

            Session.Context.RndvSpIcLang.RemoveRange(aRndvSpIc.RndvSpIcLang.ToList())
            Session.Context.RndvSpIc.Remove(aRndvSpIc)
        End Sub

        Public Sub DeleteInfoField(aRndvSpIi As RndvSpIi)
            Session.Context.RndvSpIiLang.RemoveRange(aRndvSpIi.RndvSpIiLang.ToList())

            ' Documents exist only for the document list view.
            If aRndvSpIi.DSP_TP = Common.Enums.DisplayType.DocumentListView AndAlso aRndvSpIi.RndvSpIiDc IsNot Nothing Then
                Session.Context.RndvSpIiDc.RemoveRange(aRndvSpIi.RndvSpIiDc.ToList())
            End If

            Session.Context.RndvSpIi.Remove(aRndvSpIi)
        End Sub

        ''' <summary>
        ''' Matching on SP and SP_VERSION covers every card and field of the specification.
        ''' </summary>
        Public Sub DeleteSpecificationAccessRights(aRndvSp As RndvSp)
            Dim lSp = aRndvSp.SP, lSpVersion = aRndvSp.SP_VERSION

            Session.Context.RndvSpIiAc.RemoveRange(Session.Context.RndvSpIiAc.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lSpVersion).ToList())
            Session.Context.RndvSpIcAc.RemoveRange(Session.Context.RndvSpIcAc.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lSpVersion).ToList())
            Session.Context.RndvSpAc.RemoveRange(Session.Context.RndvSpAc.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lSpVersion).ToList())
        End Sub

        Public Sub DeleteInfoCardAccessRights(aRndvSpIc As RndvSpIc)
            Dim lSp = aRndvSpIc.SP, lSpVersion = aRndvSpIc.SP_VERSION, lIc = aRndvSpIc.IC, lIcNode = aRndvSpIc.ICNODE

            Session.Context.RndvSpIiAc.RemoveRange(Session.Context.RndvSpIiAc.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lSpVersion AndAlso x.IC = lIc AndAlso x.ICNODE = lIcNode).ToList())
            Session.Context.RndvSpIcAc.RemoveRange(Session.Context.RndvSpIcAc.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lSpVersion AndAlso x.IC = lIc AndAlso x.ICNODE = lIcNode).ToList())
        End Sub

        Public Sub DeleteInfoFieldAccessRights(aRndvSpIi As RndvSpIi)
            Dim lSp = aRndvSpIi.SP, lSpVersion = aRndvSpIi.SP_VERSION, lIcNode = aRndvSpIi.ICNODE, lIiNode = aRndvSpIi.IINODE

            Session.Context.RndvSpIiAc.RemoveRange(Session.Context.RndvSpIiAc.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lSpVersion AndAlso x.ICNODE = lIcNode AndAlso x.IINODE = lIiNode).ToList())
        End Sub

    End Class
End Namespace
