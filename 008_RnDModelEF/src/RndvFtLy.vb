' Holds one row keyed by RT, RT_VERSION, LY and LY_VERSION, with a navigation to its parent
' RndvRt. The layout type is kept as text and exposed as a LayoutType enum. Audit fields carry the
' change kind and the transaction and event sequence numbers. The class attribute points its
' history at RndvRtHs, the same history type RndvRtLo uses.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvRtHs))>
Public Class RndvFtLy
    Inherits BaseEntity
    Implements IEntity, IAuditable, RnD.Common.Interfaces.IHasAuditableEntity

#Region "EF Properties"
    <EntityKey(1)>
    Public Property RT As Decimal = Nothing
    <EntityKey(2)>
    Public Property RT_VERSION As Decimal = Nothing
    <EntityKey(3)>
    Public Property LY As Decimal = Nothing
    <EntityKey(4)>
    Public Property LY_VERSION As Decimal = Nothing
    ''' <summary>
    ''' LY_TP_STR holds the stored text. Its setter is protected, so outside code changes it only
    ''' through LY_TP.
    ''' </summary>
    Private _LY_TP_STR As String
    <Obsolete>
    Public Property LY_TP_STR As String
        Get
            Return _LY_TP_STR
        End Get
        Protected Set(value As String)
            _LY_TP_STR = value
        End Set
    End Property
    Public Property LY_TP As RnD.Common.Enums.LayoutType
        Get
            ' The enum is rebuilt from the text on every read. Code that reads LY_TP often pays
            ' for this conversion each time.
            Return Enums.EdmFunctions.ConvertLayoutType(LY_TP_STR)
        End Get
        Set(value As Common.Enums.LayoutType)
            ' The enum's description is written as the text, so the stored value must be a
            ' description that ConvertLayoutType can turn back into an enum.
            LY_TP_STR = value.GetDescription()
        End Set
    End Property

#End Region

#Region "EF Audit Properties"
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Set(value As String)
            ' Once WHAT holds the description of What.Unknown, this guard fails and later
            ' assignments are ignored, so that value stays.
            If mWHAT <> Common.Enums.What.Unknown.GetDescription Then mWHAT = value
        End Set
        Get
            Return mWHAT
        End Get
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

#Region "BOH - EF Navigation Properties"

#Region "Parent Relations"
    Public Overridable Property RndvRt As RndvRt


#End Region

#End Region

#Region "Interface implementations"
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own auditable record.
            Return Me
        End Get
    End Property
#End Region

#Region "BOH - String Function"
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
