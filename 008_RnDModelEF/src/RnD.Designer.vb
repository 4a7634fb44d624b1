Option Strict Off
Option Explicit On

Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports System.Data.Entity.Core
Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Infrastructure
Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums

#If EXTENSIONS = False Then
Imports RnD.Common
#End If

#Region " Entities "

Public Class RndvCyHs
    Inherits RnD.Model.EF.BaseEntity
    Implements Common.IEntity, RnD.Common.History.IStandardAuditEntity

#Region " Constructor "

#End Region
#Region "Properties"

    <Attributes.EntityKey(1)> Public Property CY As Decimal

    <Attributes.EntityKey(2)> Public Property VERSION As Decimal

    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO

    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT

    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY

    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS

    Public Property LANG_ID As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID
#End Region
#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class

Public Class RndvCyHsDetails
    Inherits RnD.Model.EF.BaseEntity
    Implements Common.IEntity, RnD.Common.History.IExtendedAuditEntity

#Region " Constructor "

#End Region
#Region "Properties"

    <Attributes.EntityKey(1)> Public Property CY As Decimal

    <Attributes.EntityKey(2)> Public Property VERSION As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
#End Region
#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class

<Attributes.HistoryTable(GetType(RndvCyHs))>
<Attributes.HistoryDetails(GetType(RndvCyStyleHsDetails))> _
Public Class RndvCyStyle
    Inherits RnD.Model.EF.BaseEntity
    Implements Common.IEntity, RnD.Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity
#Region " Constructor "

#End Region
#Region "Properties"

    <Attributes.EntityKey(1)> Public Property VISUAL_CF As String

    <Attributes.EntityKey(2)> Public Property CY As Decimal

    <Attributes.EntityKey(3)> Public Property VERSION As Decimal

    Public Property SEQ As Decimal

    <Attributes.EntityKey(5)> Public Property PROP_NAME As String

    Public Property PROP_VALUE As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> Common.Enums.What.DELETE.GetDescription Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    Public Overridable Property RndvStyleDef As RndvStyleDef
    Public Overridable Property RndvCy As RndvCy
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region
#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class

Public Class RndvCyStyleHsDetails
    Inherits RnD.Model.EF.BaseEntity
    Implements Common.IEntity, RnD.Common.History.IExtendedAuditEntity

#Region " Constructor "

#End Region
#Region "Properties"

    <Attributes.EntityKey(1)> Public Property CY As Decimal

    <Attributes.EntityKey(2)> Public Property VERSION As Decimal

    <Attributes.EntityKey(3)> Public Property VISUAL_CF As String

    <Attributes.EntityKey(4)> Public Property PROP_NAME As String

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
#End Region
#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class

<Attributes.HistoryTable(GetType(RndvDcHs))> _
Public Class RndvDcAc
    Inherits RnD.Model.EF.BaseEntity
    Implements Common.IEntity, RnD.Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, _
        RnD.Common.Interfaces.IAccessRightEntity

#Region " Constructor "

#End Region
#Region "Properties"

    <Attributes.EntityKey(1)> Public Property DC As Decimal
    <Attributes.EntityKey(2)> Public Property VERSION As Decimal

    Public Property UP As Decimal Implements Common.Interfaces.IAccessRightEntity.UP

    Public Property US As Decimal Implements Common.Interfaces.IAccessRightEntity.US

    Private _AR_STR As String

    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    Public Property AccessRight As Common.Enums.AccessRight Implements RnD.Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            Return AR_STR.ConvertAccessRight
        End Get
        Set(ByVal value As Common.Enums.AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> Common.Enums.What.DELETE.GetDescription Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region
#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


#End Region
End Class

Public Class RndvDcAuHsDetails
    Inherits RnD.Model.EF.BaseEntity
    Implements Common.IEntity, RnD.Common.History.IExtendedAuditEntity

#Region " Constructor "

#End Region
#Region "Properties"

    <Attributes.EntityKey(1)> Public Property DC As Decimal

    <Attributes.EntityKey(2)> Public Property VERSION As Decimal

    <Attributes.EntityKey(3)> Public Property AU As Decimal

    <Attributes.EntityKey(4)> Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region
#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class
#End Region
