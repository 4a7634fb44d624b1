' Links an II node inside an evaluation, keyed by EV, IC, ICNODE and IINODE, to a document. DC and
' DC_VERSION name the document and its version for IDocumentEntity, and the RndvDc and RndvSchEvIi
' navigation properties lead to the document and to the owning node.
Option Strict On
Option Explicit On
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports LorriVio.Logger
Public Class RndvSchEvIiDc
    Inherits BaseEntity
    Implements IEntity
    Implements IDocumentEntity

    <Attributes.EntityKey(1)>
    Public Property EV As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Property IINODE As Decimal
    Public Property DC As Decimal Implements IDocumentEntity.DC
    Public Property DC_VERSION As Decimal Implements IDocumentEntity.DC_VERSION
    Public Overridable Property RndvDc As RndvDc
    Public Overridable Property RndvSchEvIi As RndvSchEvIi
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
