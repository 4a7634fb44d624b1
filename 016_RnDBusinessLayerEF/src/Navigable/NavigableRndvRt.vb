' Navigates from a request template record to its child templates and its attributes. Each child
' link is wrapped in NavigableRndvRtRt and each attribute link in NavigableRndvRtAu, and both
' resulting sequences are cached on this instance.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Namespace Navigable
Partial Friend Class NavigableRndvRt
    Inherits SessionObject

    Private ReadOnly mRndvRt As RequestTemplateRecord
    Private mChildRequestTemplates As IQueryable(Of RequestTemplateRecord)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aRndvRt As RequestTemplateRecord)
        MyBase.New(aSession)
        mRndvRt = aRndvRt
    End Sub

    Private mChildRequestTemplatesIncludeInactiveFlag As Boolean

    Friend Function ChildRequestTemplates(Optional ByVal aIncludeInactiveVersions As Boolean = False) As IQueryable(Of RequestTemplateRecord)
        ' The cache is rebuilt whenever the flag differs from the one used last. For example, a
        ' call with False followed by a call with True rebuilds the query, and a second call with
        ' True reuses it.
        If mChildRequestTemplates Is Nothing OrElse mChildRequestTemplatesIncludeInactiveFlag <> aIncludeInactiveVersions Then
            mChildRequestTemplatesIncludeInactiveFlag = aIncludeInactiveVersions
            Dim lQueryChildren = mRndvRt.ChildRequestTemplates
            ' The projection is stored rather than its results, so new wrappers are created each
            ' time the sequence is enumerated.
            mChildRequestTemplates = lQueryChildren.Select(Function(x) New NavigableRndvRtRt(Session, x, aIncludeInactiveVersions).RndvRtChild).AsQueryable
        End If
        Return mChildRequestTemplates
    End Function

    Private mRndvAu As IEnumerable(Of RndvAu)
    Friend ReadOnly Property RndvAu As IEnumerable(Of RndvAu)
        Get
            ' Built once, with no inactive-versions argument, so NavigableRndvRtAu uses its
            ' default of False.
            If mRndvAu Is Nothing Then
                mRndvAu = mRndvRt.RndvRtAu.Select(Function(x) New NavigableRndvRtAu(Session, x).RndvAu)
            End If
            Return mRndvAu
        End Get
    End Property

End Class
End Namespace
