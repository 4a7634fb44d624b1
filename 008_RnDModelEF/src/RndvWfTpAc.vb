' Holds an access right for the row keyed by WF_TP and WF_TP_VERSION, together with UP and US.
' History starts enabled, and the HistoryTable attribute names RndvWfTpHs. The right is stored as
' text in AR_STR and converted to and from an AccessRight enum on every read and write. The object
' acts as its own IAuditable, and WHAT locks once it holds the DeleteFJ description.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports Z.EntityFramework.Extensions

<HistoryTable(GetType(RndvWfTpHs))>
Public Class RndvWfTpAc
    Inherits BaseEntity
    Implements IAuditable, IHasAuditableEntity, IAccessRightEntity
    Public Sub New()
        ' Every new instance starts with history enabled. Set EnableHistory to False after
        ' construction to turn it off.
        EnableHistory = True
    End Sub
    ''' <summary>
    ''' Entity Keys
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <EntityKey(1)>
    Public Property WF_TP As Decimal
        Get
            Return _WF_TP
        End Get
        Set(value As Decimal)
            _WF_TP = value
        End Set
    End Property
    Private _WF_TP As Decimal

    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal
        Get
            Return _WF_TP_VERSION
        End Get
        Set(value As Decimal)
            _WF_TP_VERSION = value
        End Set
    End Property
    Private _WF_TP_VERSION As Decimal


    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US
    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    Private _AR_STR As String

    ''' <summary>
    ''' No enum is cached. Each get re-parses AR_STR with EdmFunctions.ConvertAccessRight, and each
    ''' set overwrites AR_STR with the GetDescription text of the value.
    ''' </summary>
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get

            Return mWHAT
        End Get
        Set(value As String)
            ' This tests the current value, not the incoming one. Once WHAT holds the DeleteFJ
            ' description, every later assignment is ignored, so that value cannot be overwritten.
            If mWHAT = RnD.Common.Enums.What.DeleteFJ.GetDescription() Then Exit Property
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    'Extended Properties
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns Me, so the IHasAuditableEntity view and the IAuditable view are one and the same
    ''' object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable so Entity Framework can override it in a lazy-loading proxy.
    ''' </summary>
    Public Overridable Property RndvWfTp As RndvWfTp
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
