' Entity class for a timed event row keyed by EV_SEQ alone. It holds the object and event columns
' seen on RndvEv plus an EXECUTE_AT time, and it implements IHasSequence.
Imports RnD.Common
Imports RnD.Common.ExtensionMethods
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvEvTimed
    Inherits BaseEntity
    Implements IEntity, IHasSequence

    <EntityKey(1)>
    Public Property EV_SEQ As Decimal
    ''' <summary>
    ''' CREATED_ON is a non-nullable DateTimeOffset here, unlike RndvEv, so a row built without it
    ''' holds the type's default value rather than Nothing.
    ''' </summary>
    Public Property CREATED_ON As DateTimeOffset
    Public Property CLIENT_ID As String
    Public Property APPLIC As String
    Public Property DBAPI_NAME As String
    Public Property EVMGR_NAME As String
    Public Property OBJECT_TP As String
    Public Property OBJECT_ID As String
    Public Property OBJECT_LC As Decimal?
    Public Property OBJECT_LC_VERSION As Decimal?
    Public Property OBJECT_SS As Decimal?
    Public Property EV_TP As String
    Public Property EV_DETAILS As String
    Public Property EXECUTE_AT As DateTimeOffset?
    Public Property OBJECT_IDS As String
    ''' <summary>
    ''' The user column is USERID here, while RndvEv and RndvEvRulesDelayed name it USERNAME; all
    ''' are Decimal?.
    ''' </summary>
    Public Property USERID As Decimal?

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
