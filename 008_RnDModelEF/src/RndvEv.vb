' Entity class holding one event row: object type and identifiers, lifecycle values, event type,
' user and details. All of them are plain auto-properties with no logic beyond text formatting. It
' inherits BaseEntity and implements IEntity and IHasSequence.
Imports RnD.Common
Imports RnD.Common.ExtensionMethods
Imports RnD.Common.Extenstions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvEv
    Inherits BaseEntity
    Implements IEntity, IHasSequence

    ''' <summary>
    ''' TR_SEQ and EV_SEQ are the two properties marked EntityKey, with positions 1 and 2.
    ''' </summary>
    <EntityKey(1)>
    Public Property TR_SEQ As Decimal
    <EntityKey(2)>
    Public Property EV_SEQ As Decimal
    Public Property CREATED_ON As DateTimeOffset?
    Public Property CLIENT_ID As String
    Public Property APPLIC As String
    Public Property DBAPI_NAME As String
    Public Property EVMGR_NAME As String
    Public Property OBJECT_TP As String
    Public Property OBJECT_ID As String
    Public Property OBJECT_IDS As String
    Public Property OBJECT_LC As Decimal?
    Public Property OBJECT_LC_VERSION As Decimal?
    Public Property OBJECT_SS As Decimal?
    Public Property EV_TP As String
    Public Property USERNAME As Decimal?
    Public Property EV_DETAILS As String

    ''' <summary>
    ''' Formatting is delegated to RnDConnection.GetStringFunction, which receives the entity
    ''' itself.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
