' Models one entity keyed by UP, VERSION, APPLIC, FEATURE and TOPIC, whose flag is kept as text in
' FA_STR and read or written as a NullableBool through FA. The entity audits itself:
' AuditableEntity returns the instance, and its history attributes point at RndvUpHs and
' RndvUpHsDetails.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvUpHs))> _
<HistoryDetails(GetType(RndvUpHsDetails))> _
    Public Class RndvUpFa
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    Private _FA_STR As String

    <EntityKey(1)> _
    Public Property UP() As Decimal
    <EntityKey(2)> _
    Public Property VERSION() As Decimal
    <EntityKey(3)> _
    Public Property APPLIC() As String
    <EntityKey(4)> _
    Public Property FEATURE() As String
    <EntityKey(5)> _
    Public Property TOPIC() As String
    <Obsolete()> _
    Public Property FA_STR() As String
        Get
            Return _FA_STR
        End Get
        Protected Set(ByVal value As String)
            _FA_STR = value
        End Set
    End Property
    Public Property FA() As NullableBool
        Get
            ' The stored text is converted again on each read, and no result is cached.
            Return EdmFunctions.ConvertNullableBool(Me.FA_STR)
        End Get
        Set(ByVal value As NullableBool)
            Me.FA_STR = value.GetDescription()
        End Set
    End Property
    Private Property mWHAT() As String
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(ByVal value As String)
            ' Once mWHAT holds the Keep description, later assignments are ignored, so that mark
            ' cannot be overwritten.
            If (Me.mWHAT <> RnD.Common.Enums.What.Keep.GetDescription()) Then
                Me.mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return Me.GetStringFunction()
    End Function
End Class
