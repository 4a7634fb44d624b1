' Plain entity row that holds an attribute value (VALUE, with AU, AU_VERSION and AUSEQ) for an RP
' record, keyed by ROOT_PARENT_ID and VERSION. Unlike RndvPtIpAu, it has no history table, no
' audit members and an empty constructor.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Partial Public Class RndvRpAu
    Inherits BaseEntity
    Implements Common.IEntity
    Public Sub New()

    End Sub
    ''' <summary>
    ''' ROOT_PARENT_ID below reads and writes _RP, the hidden backing field of this auto-property,
    ''' so RP and ROOT_PARENT_ID always hold the same number.
    ''' </summary>
    Public Property RP As Decimal
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal
        Get
            Return _RP
        End Get
        Set(value As Decimal)
            _RP = value
        End Set
    End Property
    Private _VERSION As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property

    Public Property AU As Decimal
    Public Property AU_VERSION As Decimal
    Public Property AUSEQ As Decimal
    Public Property VALUE As String

    Public Overridable Property RndvAu As RndvAu
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
