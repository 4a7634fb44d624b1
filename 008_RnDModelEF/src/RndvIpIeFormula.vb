''' <summary>
''' Stores an IDENTIFIER string and its CALC_FORMULA text under a five-part key. The key starts with
''' ID, then IP, IP_VERSION, IE and IE_SEQ, and an overridable RndvIp parent property is declared.
''' </summary>
Public Class RndvIpIeFormula
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.Interfaces.IHasSequence

    Public Sub New()
    End Sub

#Region "Properties"
    <Attributes.EntityKey(1)>
    Public Property ID As Decimal

    <Attributes.EntityKey(2)>
    Public Property IP As Decimal

    ''' <summary>
    ''' Sibling classes call these VERSION and SEQ, so any code mapping between them must rename the
    ''' properties.
    ''' </summary>
    <Attributes.EntityKey(3)>
    Public Property IP_VERSION As Decimal

    <Attributes.EntityKey(4)>
    Public Property IE As Decimal

    <Attributes.EntityKey(5)>
    Public Property IE_SEQ As Decimal

    Public Property IDENTIFIER As String

    Public Property CALC_FORMULA As String

#Region "Navigation Properties"

#Region "Child"

#End Region

#Region "Parent"
    Public Overridable Property RndvIp As RndvIp


#End Region

#End Region
#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
