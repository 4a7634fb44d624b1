' Maps a layout row keyed by RQ, ICNODE, IINODE and SEQ. It exposes LY and LY_VERSION through
' IPPSGLayoutTable, so code written against that interface can read them.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Public Class RndvRqIiLy
    Inherits BaseEntity
    Implements IEntity, IEventRules, IPPSGLayoutTable

    <EntityKey(1)>
    Public Property RQ As Decimal

    <EntityKey(2)>
    Public Property ICNODE As Decimal

    <EntityKey(3)>
    Public Property IINODE As Decimal

    ''' <summary>
    ''' SEQ is the last key part, so several layout rows can share the same RQ, ICNODE and IINODE.
    ''' </summary>
    <EntityKey(4)>
    Public Property SEQ As Decimal

    Public Property LY As Decimal Implements IPPSGLayoutTable.LY
    Public Property LY_VERSION As Decimal Implements IPPSGLayoutTable.LY_VERSION


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
