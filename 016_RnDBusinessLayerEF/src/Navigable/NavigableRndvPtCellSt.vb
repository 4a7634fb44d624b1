' Wraps an RndvPtCellSt row and resolves the sample type record it references from its ST and
' ST_VERSION values. The version comes from the base class's GetVersion, and the record is looked
' up through the session context.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Namespace Navigable
Partial Friend Class NavigableRndvPtCellSt
    Inherits NavigableBase(Of RndvPtCellSt)

    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), ByVal aPtCellSt As RndvPtCellSt, Optional ByVal aIncludeInactiveVersions As Boolean = False)
        MyBase.New(aSession, aPtCellSt, aIncludeInactiveVersions)
    End Sub

    Private mSampleType As SampleTypeRecord
    Public ReadOnly Property RndvSt As SampleTypeRecord
        Get
            ' The record is cached only when a lookup finds one, so a Nothing result leads to a
            ' fresh lookup on every later access.
            If mSampleType Is Nothing Then
                Dim lSampleTypeVersion = GetVersion(Of SampleTypeRecord)(mNavigableEntity.ST, mNavigableEntity.ST_VERSION)
                mSampleType = Session.Context.RndvSt.FindFast(Session.Context, mNavigableEntity.ST, lSampleTypeVersion)
            End If
            Return mSampleType
        End Get
    End Property
End Class
End Namespace
