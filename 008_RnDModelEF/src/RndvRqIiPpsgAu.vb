' Maps a row keyed by RQ, ICNODE and IINODE that points to an AU and its version. Both are exposed
' through IAttributeEntityBase for code that handles attribute entities through that interface.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Public Class RndvRqIiPpsgAu
    Inherits BaseEntity
    Implements IEntity, IEventRules, IAttributeEntityBase

#Region "Properties"


    <EntityKey(1)>
    Public Property RQ As Decimal

    <EntityKey(2)>
    Public Property ICNODE As Decimal

    <EntityKey(3)>
    Public Property IINODE As Decimal
    ''' <summary>
    ''' AU and AU_VERSION are not key parts, so each key holds exactly one AU pair.
    ''' </summary>
    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
