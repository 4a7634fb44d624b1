Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvSdHs))>
Partial Public Class RndvSdAu
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity


    ''' <summary>
    ''' History is switched on at construction, so every new instance records its changes in
    ''' RndvSdHs unless a caller turns it off.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        EnableHistory = True
    End Sub

#Region "Indexers"

    Public Property SD As Decimal
    ''' <summary>
    ''' Key 1 reads and writes SD directly, so this key and SD can never hold different values.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID() As Decimal
        Get
            Return SD
        End Get
        Set(value As Decimal)
            SD = value
        End Set
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' AU and AU_VERSION supply the generic key and version through IEntity.
    ''' </summary>
    Public Property AU() As Decimal

    Public Property AU_VERSION() As Decimal

    ''' <summary>
    ''' Quick-target by this property. Has no meaning. Just an AU.
    ''' </summary>
    Public Property AUSEQ() As Decimal

    ''' <summary>
    ''' Contains the value of the AU
    ''' </summary>
    Public Property VALUE() As String

    Private Property mWHAT As String

    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the RecordSaved description it is frozen, as in RndvSdCs, and any
            ' later assignment is silently ignored.
            If Not Me.mWHAT = Global.RnD.Common.Enums.What.RecordSaved.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' The Transaction ID of the transaction this Audit-log was written within.
    ''' </summary>
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ

    ''' <summary>
    ''' The EvolutionCounter associated with this Transaction and this AuditLog.
    ''' </summary>
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory() As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own audit record.
            Return Me
        End Get
    End Property

    Public Overridable Property RndvAu() As RndvAu

#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
