' Entity linking an LO value to an AL value through a two-part key, carrying the IAuditable
' fields. Its attributes name RndvLoHs and RndvLoHsDetails as its history and history-detail
' types.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvLoHs)), HistoryDetails(GetType(RndvLoHsDetails))>
Public Class RndvLoAl
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity

    Public Sub New()
        ' Every new instance starts with EnableHistory set to True, and callers must set it to
        ' False explicitly to change that.
        EnableHistory = True
    End Sub
#Region "Properties"

    <EntityKey(1)> Public Property LO As Decimal
    <EntityKey(2)> Public Property AL As Decimal

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the LearningObjectTrans description, later assignments are ignored,
            ' so that value stays for the life of the instance.
            If mWHAT = Global.RnD.Common.Enums.What.LearningObjectTrans.GetDescription() Then
                Exit Property
            End If
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the entity itself because it implements IAuditable directly.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    Public Overridable Property RndvLo As RndvLo
    Public Overridable Property RndvAl As RndvAl

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
