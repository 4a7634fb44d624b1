' Wraps an RndvPtCs row and lazily loads the condition set named by its CS value through the
' session context. Unlike the other wrappers, it does not inherit NavigableBase and does not
' resolve a version.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Namespace Navigable
Partial Public Class NavigableRndvPtCs
    Inherits SessionObject

    Private ReadOnly mPtCs As RndvPtCs
    Private ReadOnly mIncludeInactiveVersions As Boolean

    ''' <summary>
    ''' Without the flag argument, mIncludeInactiveVersions keeps its default of False.
    ''' </summary>
    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aPtCs As RndvPtCs)
        MyBase.New(aSession)
        mPtCs = aPtCs
    End Sub

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aPtCs As RndvPtCs, ByVal aIncludeInactiveVersions As Boolean)
        MyBase.New(aSession)
        mPtCs = aPtCs
        mIncludeInactiveVersions = aIncludeInactiveVersions
    End Sub

    Private mConditionSet As RndvCs
    Public ReadOnly Property RndvCs As RndvCs
        Get
            ' The lookup passes only CS, with no version argument. A Nothing result is not cached,
            ' so it is queried again on the next access.
            If mConditionSet Is Nothing Then
                mConditionSet = Session.Context.RndvCs.FindFast(Session.Context, mPtCs.CS)
            End If
            Return mConditionSet
        End Get
    End Property
End Class
End Namespace
