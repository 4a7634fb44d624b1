' Entity class for a row that merges the event columns of RndvEv with the rule columns CONDITION,
' AF, AF_DELAY and AF_DELAY_UNIT of RndvEvRules, plus an EXECUTE_AT time. It uses the same TR_SEQ
' and EV_SEQ key pair as RndvEv but does not implement IHasSequence.
Imports RnD.Common
Imports RnD.Common.ExtensionMethods
Imports RnD.Common.Extenstions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvEvRulesDelayed
    Inherits BaseEntity
    Implements IEntity

    <EntityKey(1)>
    Public Property TR_SEQ As Decimal
    <EntityKey(2)>
    Public Property EV_SEQ As Decimal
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
    Public Property USERNAME As Decimal?
    Public Property EV_DETAILS As String
    ''' <summary>
    ''' These rule columns match RndvEvRules by name and type. RULE_NR and CUSTOM are not among
    ''' them.
    ''' </summary>
    Public Property CONDITION As String
    Public Property AF As String
    Public Property AF_DELAY As Decimal?
    Public Property AF_DELAY_UNIT As String
    Public Property CREATED_ON As DateTimeOffset?
    ''' <summary>
    ''' EXECUTE_AT is nullable, so a row may carry no scheduled time.
    ''' </summary>
    Public Property EXECUTE_AT As DateTimeOffset?

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
