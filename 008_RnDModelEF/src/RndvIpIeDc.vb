''' <summary>
''' Links a row keyed by IP, VERSION, IE and SEQ to a document through DC and DC_VERSION, which are
''' exposed via IDocumentEntity. Overridable properties lead to the RndvDc and RndvIpIe parents.
''' </summary>
Public Class RndvIpIeDc
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.Interfaces.IDocumentEntity

    Public Sub New()
    End Sub

#Region "Properties"
    <Attributes.EntityKey(1)>
    Public Property IP As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    <Attributes.EntityKey(3)>
    Public Property IE As Decimal

    <Attributes.EntityKey(4)>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' DC and DC_VERSION have no EntityKey attribute, unlike the four properties above.
    ''' </summary>
    Public Property DC As Decimal Implements Common.Interfaces.IDocumentEntity.DC

    Public Property DC_VERSION As Decimal Implements Common.Interfaces.IDocumentEntity.DC_VERSION

#End Region

#Region "Navigation Properties"

#Region "Child"

#End Region

#Region "Parent"
    Public Overridable Property RndvDc As RndvDc
    Public Overridable Property RndvIpIe As RndvIpIe

#End Region

#End Region
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
