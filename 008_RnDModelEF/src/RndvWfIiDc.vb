' Maps one row, keyed by five Decimal values (WF, IC, ICNODE, II, IINODE), to a document given by
' DC and DC_VERSION. Navigation properties reach the related RndvDc and RndvWfIi entities. The key
' parts carry EntityKey numbers 1 to 5 and are plain field-backed properties with no checks.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Validation
Imports Z.EntityFramework.Extensions

Public Class RndvWfIiDc
    Inherits BaseEntity
    Implements IDocumentEntity
    <EntityKey(1)>
    Public Property WF As Decimal
        Get
            Return _WF
        End Get
        Set(value As Decimal)
            _WF = value
        End Set
    End Property
    Private _WF As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal
        Get
            Return _IC
        End Get
        Set(value As Decimal)
            _IC = value
        End Set
    End Property
    Private _IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
        Get
            Return _ICNODE
        End Get
        Set(value As Decimal)
            _ICNODE = value
        End Set
    End Property
    Private _ICNODE As Decimal

    <EntityKey(4)>
    Public Property II As Decimal
        Get
            Return _II
        End Get
        Set(value As Decimal)
            _II = value
        End Set
    End Property
    Private _II As Decimal

    <EntityKey(5)>
    Public Property IINODE As Decimal
        Get
            Return _IINODE
        End Get
        Set(value As Decimal)
            _IINODE = value
        End Set
    End Property
    Private _IINODE As Decimal

    ''' <summary>
    ''' DC and DC_VERSION have no EntityKey mark, so they are outside the five-part key; they are
    ''' the members that fulfil IDocumentEntity.
    ''' </summary>
    Public Property DC As Decimal Implements IDocumentEntity.DC
    Public Property DC_VERSION As Decimal Implements IDocumentEntity.DC_VERSION
    ''' <summary>
    ''' These navigation properties are Overridable so Entity Framework can override them in
    ''' lazy-loading proxies.
    ''' </summary>
    Public Overridable Property RndvDc As RndvDc
    Public Overridable Property RndvWfIi As RndvWfIi
    ''' <summary>
    ''' The text comes wholly from RnDConnection.GetStringFunction, which is given this instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
