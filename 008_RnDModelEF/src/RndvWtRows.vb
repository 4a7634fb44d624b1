' Defines a row entity with the composite key WT, VERSION, ROWNR, and the detail entity that
' records per-property old and new values for its history. Two flag columns are stored as strings
' and read or written through NullableBool properties that convert on every access. The row entity
' returns itself as its auditable entity, and its WHAT setter stops accepting values once the SC
' marker is stored. Attributes tie it to the RndvWtHs history table and the RndvWtRowsHsDetails
' detail type.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvWtHs))>
<HistoryDetails(GetType(RndvWtRowsHsDetails))>
Public Class RndvWtRows
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IAuditable
    Implements IHasAuditableEntity
    ''' <summary>
    ''' The EntityKey numbers give the key column order: WT, then VERSION, then ROWNR.
    ''' </summary>
    <EntityKey(1)> Public Property WT As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal
    <EntityKey(3)> Public Property ROWNR As Decimal
    Public Property ST As Decimal?
    Public Property ST_VERSION As Decimal?
    Public Property SC As Decimal?
    Private _SC_CREATE_STR As String
    ''' <summary>
    ''' The setter is protected, so outside code changes this value only through SC_CREATE.
    ''' </summary>
    <Obsolete> Public Property SC_CREATE_STR As String
        Get
            Return _SC_CREATE_STR
        End Get
        Protected Set(value As String)
            _SC_CREATE_STR = value
        End Set
    End Property
    Public Property SC_CREATE As RnD.Common.Enums.NullableBool
        Get
            ' Converted on every read, with nothing cached, so changes to SC_CREATE_STR show up at
            ' once.
            Return EdmFunctions.ConvertNullableBool(SC_CREATE_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            ' Stores the enum's description text, so reading it back works only if
            ' ConvertNullableBool accepts what GetDescription produces.
            SC_CREATE_STR = value.GetDescription()
        End Set
    End Property

    Private _FIXED_POSITION_STR As String
    <Obsolete> Public Property FIXED_POSITION_STR As String
        Get
            Return _FIXED_POSITION_STR
        End Get
        Protected Set(value As String)
            _FIXED_POSITION_STR = value
        End Set
    End Property
    Public Property FIXED_POSITION As RnD.Common.Enums.NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(FIXED_POSITION_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            FIXED_POSITION_STR = value.GetDescription()
        End Set
    End Property
    Private Property mWHAT As String
    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the SC description, every later assignment is ignored. For example,
            ' setting the SC value and then another value leaves the SC value in place.
            If mWHAT <> RnD.Common.Enums.What.SC.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History is recorded by default unless a caller switches it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements RnD.Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As RnD.Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returning Me means callers of IHasAuditableEntity audit this same object.
            Return Me
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
    ''' <summary>
    ''' Overridable lets Entity Framework substitute a lazy-loading proxy for this navigation.
    ''' </summary>
    Public Overridable Property RndvWt As RndvWt
End Class

''' <summary>
''' Carries the same three key columns as RndvWtRows, the TR_SEQ and EV_SEQ sequence values, and a
''' property name with its old and new values as strings.
''' </summary>
Public Class RndvWtRowsHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity
    <EntityKey(1)> Public Property WT As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal
    <EntityKey(3)> Public Property ROWNR As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Brackets escape the reserved word Property so it can be used as a member name.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
