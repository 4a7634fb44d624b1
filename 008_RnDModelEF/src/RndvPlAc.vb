' Holds PL with UP, US and an access right, and takes part in history. Its HistoryTable attribute
' names RndvPlHs, and the constructor switches EnableHistory on. The IAuditable members (WHAT, its
' description, TR_SEQ and EV_SEQ) are exposed through AuditableEntity, which returns the instance
' itself. The access right is stored as the string AR_STR and read or written through the typed
' AccessRight property.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvPlHs))>
Public Class RndvPlAc
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity, IAccessRightEntity

    ''' <summary>
    ''' Every new instance starts with history enabled, so a caller that wants none has to clear
    ''' EnableHistory after construction.
    ''' </summary>
    Sub New()
        Me.EnableHistory = True
    End Sub

    <EntityKey(1)> Public Property PL As Decimal
    Public Property UP As Decimal Implements IAccessRightEntity.Up
    Public Property US As Decimal Implements IAccessRightEntity.Us

    <Obsolete> Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal Value As String)
            _AR_STR = Value
        End Set
    End Property

    Property AccessRight As Common.Enums.AccessRight Implements IAccessRightEntity.AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal Value As Common.Enums.AccessRight)
            AR_STR = Value.GetDescription()
        End Set
    End Property


    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.What
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the VersionCreated description, later assignments are ignored. For
            ' example, assigning any other value afterwards leaves VersionCreated in place.
            If mWHAT <> Common.Enums.What.VersionCreated.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.What_Description
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvPl As RndvPl
    Private _AR_STR As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
