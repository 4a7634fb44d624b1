' Entity class for one rule row with no logic of its own. It holds the object and event type
' columns also found on RndvEv, plus CONDITION, AF, AF_DELAY with its unit, and CUSTOM.
Imports RnD.Common
Imports RnD.Common.ExtensionMethods
Imports RnD.Common.Extenstions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvEvRules
    Inherits BaseEntity
    Implements IEntity

    ''' <summary>
    ''' RULE_NR is the single EntityKey. Unlike RndvEv there are no TR_SEQ, EV_SEQ, CLIENT_ID or
    ''' EV_DETAILS columns.
    ''' </summary>
    <EntityKey(1)>
    Public Property RULE_NR As Decimal
    Public Property APPLIC As String
    Public Property DBAPI_NAME As String
    Public Property OBJECT_TP As String
    Public Property OBJECT_ID As String
    Public Property OBJECT_LC As Decimal?
    Public Property OBJECT_LC_VERSION As Decimal?
    Public Property OBJECT_SS As Decimal?
    Public Property EV_TP As String
    Public Property CONDITION As String
    Public Property AF As String
    Public Property AF_DELAY As Decimal?
    Public Property AF_DELAY_UNIT As String
    Public Property CUSTOM As String

    ''' <summary>
    ''' Same delegated formatting as the other entities.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
