' Maps an attribute value attached to a parent record and version, set up for audit and history
' handling. The parent id is stored once and exposed under two names, and together with VERSION it
' forms the key. WHAT cannot be overwritten once it holds the disable marker.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

<HistoryTable(GetType(RndvPtHs))>
Partial Public Class RndvPtAu
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IAttributeEntity

    Public Sub New()
        EnableHistory = True
    End Sub

    Public Property PT As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID is an alias of PT through the auto-property's hidden _PT field. Setting PT to
    ''' 5 makes ROOT_PARENT_ID return 5, and the reverse also holds, so the key and the parent
    ''' column cannot drift apart.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _PT
        End Get
        Set(value As Decimal)
            _PT = value
        End Set
    End Property
    Private _VERSION As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property
    Public Property AU As Decimal Implements IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ
    Public Property VALUE As String Implements IAttributeEntity.VALUE

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Assignments made after the PDM_DISABLE description has been stored are dropped
            ' without error.
            If Not (mWHAT = RnD.Common.Enums.What.PDM_DISABLE.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns itself so audit code works directly on this row.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvAu As RndvAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
