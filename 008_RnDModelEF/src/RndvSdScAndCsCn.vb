' Defines two auditable SD link entities. RndvSdSc ties an SD to an SC with a value and a
' sequence. RndvSdCsCn ties an SD to a CS node's CN with a value. Both name RndvSdHs as their
' history type and return themselves as AuditableEntity. They start with EnableHistory True and
' guard WHAT so that a placeholder value, once set, sticks.
Imports LorriVio.Common.Logger
Imports RnD.Common
Imports RnD.Model.EF.Enums
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

''' <summary>
''' Changes to this entity are tied to the SD-level history type, not to a history type of their
''' own.
''' </summary>
<Global.RnD.Model.EF.Attributes.HistoryTable(GetType(RndvSdHs))>
Public Class RndvSdSc
    Inherits BaseEntity
    Implements IEntity, IHasAuditableEntity, IAuditable

    <Global.RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property SD As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property SC As Decimal
    ''' <summary>
    ''' SC_VALUE is not part of the key; the key positions used are 1, 2 and 4.
    ''' </summary>
    Public Property SC_VALUE As String
    <Global.RnD.Model.EF.Attributes.EntityKey(4)>
    Public Property SEQ As Decimal
    Public Property ASSIGN_DATE As DateTimeOffset?
    Public Property ASSIGNED_BY As Decimal?

    ''' <summary>
    ''' Defaults to True, so history is on unless a caller turns it off for an instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns Me, so the entity is its own audit source.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' A new value is stored only while mWHAT differs from the placeholder's description.
            ' Once mWHAT equals it, every later assignment is silently dropped.
            If mWHAT <> Global.RnD.Common.Enums.What.THIS_IS_PLACEHOLDER_ONLY.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Navigation to the related RndvSc row.
    ''' </summary>
    Public Overridable Property RndvSc As RndvSc

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Shares the SD history type with RndvSdSc.
''' </summary>
<Global.RnD.Model.EF.Attributes.HistoryTable(GetType(RndvSdHs))>
Public Class RndvSdCsCn
    Inherits BaseEntity
    Implements IEntity, IHasAuditableEntity, IAuditable

    <Global.RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property SD As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property CSNODE As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(3)>
    Public Property CS As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(4)>
    Public Property CN As Decimal
    ''' <summary>
    ''' CN_SHORT_DESC and VALUE are not keys; the key positions used are 1 to 4 and 6.
    ''' </summary>
    Public Property CN_SHORT_DESC As String
    <Global.RnD.Model.EF.Attributes.EntityKey(6)>
    Public Property CNSEQ As Decimal
    Public Property VALUE As String

    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The same placeholder lock as in RndvSdSc: after the placeholder text is stored,
            ' later values are ignored.
            If mWHAT <> Global.RnD.Common.Enums.What.THIS_IS_PLACEHOLDER_ONLY.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Navigation to the related RndvCsCn row.
    ''' </summary>
    Public Overridable Property RndvCsCn As RndvCsCn

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
