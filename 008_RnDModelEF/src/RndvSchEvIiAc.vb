' Maps an access-right row for an II node inside an evaluation, keyed by EV, IC, ICNODE and
' IINODE, with a link to its RndvSchEvIi parent. The right is stored only as the string AR_STR and
' is exposed as an enum through AccessRight.
Option Strict On
Option Explicit On
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports LorriVio.Logger
Public Class RndvSchEvIiAc
    Inherits BaseEntity
    Implements IEntity
    Implements IAccessRightEntity

    Private _AR_STR As String

    <Attributes.EntityKey(1)>
    Public Property EV As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Property IINODE As Decimal
    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US
    ''' <summary>
    ''' Marked Obsolete and given a protected setter, so outside code is steered to AccessRight
    ''' instead.
    ''' </summary>
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing is cached here: each read converts AR_STR again, and each write stores the enum's
    ''' description text.
    ''' </summary>
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set
            AR_STR = Value.GetDescription()
        End Set
    End Property
    Public Overridable Property RndvSchEvIi As RndvSchEvIi
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
