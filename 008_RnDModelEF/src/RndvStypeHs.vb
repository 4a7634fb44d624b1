' Defines Entity Framework entity classes for history rows, a settings row and an auditable
' SQL-text row. The header history classes (RndvStypeHs, RndvSynHs) carry who, what, when and why
' fields. The detail classes carry one property name with its old and new values. Both kinds
' expose TR_SEQ and EV_SEQ through IAuditEntity. RndvTkDetailsSql uses attributes to name the
' types its history goes into, and it presents itself as its own IAuditable. Every class's
' ToString hands the instance to GetStringFunction.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

'RNDV_STYPE_HS
Public Class RndvStypeHs
    Inherits BaseEntity
    Implements IEntity, Common.History.IStandardAuditEntity

    ''' <summary>
    ''' STYPE is the only key column of this header row. TR_SEQ and EV_SEQ below implement
    ''' IAuditEntity, while the other audit fields implement IStandardAuditEntity.
    ''' </summary>
    <EntityKey(1)> Public Property STYPE() As Decimal
    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset together with the logged time, so rows written from
    ''' different time zones still compare correctly.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a header row may carry no language id.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

Public Class RndvStypeHsDetails
    Inherits BaseEntity
    Implements IEntity, Common.History.IExtendedAuditEntity

    <EntityKey(1)> Public Property STYPE() As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ
    ''' <summary>
    ''' Brackets are needed because Property is a reserved word in Visual Basic; the interface
    ''' member keeps the plain name PROPERTY.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

Public Class RndvSynHs
    Inherits BaseEntity
    Implements IEntity, Common.History.IStandardAuditEntity

    ''' <summary>
    ''' SY plays the same single-key role here that STYPE plays in RndvStypeHs.
    ''' </summary>
    <EntityKey(1)> Public Property SY() As Decimal
    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

Public Class RndvSynHsDetails
    Inherits BaseEntity
    Implements IEntity, Common.History.IExtendedAuditEntity

    <EntityKey(1)> Public Property SY() As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

'RNDV_SYSTEM
Public Class RndvSystem
    Inherits BaseEntity
    Implements IEntity

    ''' <summary>
    ''' SETTING_NAME is the sole key, so each name maps to one SETTING_VALUE. Both are plain
    ''' strings, and any typed conversion is left to the caller.
    ''' </summary>
    <EntityKey(1)>
    Public Property SETTING_NAME() As String
    Public Property SETTING_VALUE() As String

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class


Public Class RndvTkDetailsHsDetails
    Inherits BaseEntity
    Implements IEntity, Common.History.IExtendedAuditEntity

    ''' <summary>
    ''' The key order here is TK, VERSION, SEQ, COL_ID. In RndvTkDetailsSql, COL_ID is key 3 and SEQ
    ''' is key 4.
    ''' </summary>
    <EntityKey(1)> Public Property TK() As Decimal
    <EntityKey(2)> Public Property VERSION() As Decimal
    <EntityKey(3)> Public Property SEQ() As Decimal
    <EntityKey(4)> Public Property COL_ID() As String
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' RndvTkHs is named as the header history type and RndvTkDetailsSqlHsDetails as the per-property
''' details type for this entity.
''' </summary>
<HistoryTable(GetType(RndvTkHs))>
<HistoryDetails(GetType(RndvTkDetailsSqlHsDetails))>
Public Class RndvTkDetailsSql
    Inherits BaseEntity
    Implements Common.History.IAuditEntity
    Implements IEntity, Common.History.IAuditable, IHasAuditableEntity, IEntityWithSQLValue

    <EntityKey(1)> Public Property TK() As Decimal
    <EntityKey(2)> Public Property VERSION() As Decimal
    <EntityKey(3)> Public Property COL_ID() As String
    <EntityKey(4)> Public Property SEQ() As Decimal
    ''' <summary>
    ''' SQLTEXT is the value exposed through IEntityWithSQLValue.
    ''' </summary>
    Public Property SQLTEXT As String Implements IEntityWithSQLValue.SQLTEXT
    ''' <summary>
    ''' LY and LY_VERSION are nullable, so a row need not carry either value.
    ''' </summary>
    Public Property LY As Decimal?
    Public Property LY_VERSION As Decimal?
    ''' <summary>
    ''' using some trickeries to make a default value work and can still be overwritten. a simple readonly string property won't work with automapper - it will try to set a value which will fail
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property mWHAT As String
    ''' <summary>
    ''' The getter returns whatever the setter last let through.
    ''' </summary>
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the ENTITY_DETAILS_NEW description, later assignments are ignored.
            ' Until then, any value is stored, including Nothing. Example: assign the
            ' ENTITY_DETAILS_NEW description, then assign "X"; WHAT still returns the
            ' ENTITY_DETAILS_NEW description.
            If mWHAT <> Common.Enums.What.ENTITY_DETAILS_NEW.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ, Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ, Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' The initializer makes EnableHistory True on every new instance, so a caller has to set it to
    ''' False explicitly.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Returns Me, so code reaching this object through IHasAuditableEntity reads and writes the
    ''' same WHAT, TR_SEQ and EV_SEQ as the entity itself.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' The property is Overridable, which lets Entity Framework substitute a lazy-loading proxy for
    ''' the related RndvTkDetails.
    ''' </summary>
    Public Overridable Property RndvTkDetails() As RndvTkDetails
    ''' <summary>
    ''' Like the other classes here, the text form comes from GetStringFunction applied to this
    ''' instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
