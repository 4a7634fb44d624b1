' Maps a row keyed by MT, VERSION and CP that carries two lower limits, two upper limits and a
' unit, and takes part in auditing. The class attributes tie it to RndvMtHs as its history table
' and to RndvMtMrHsDetails as its per-property detail type. AuditableEntity hands the entity
' itself to any consumer of IHasAuditableEntity.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnDCommon = RnD.Common

<HistoryTable(GetType(RndvMtHs))>
<HistoryDetails(GetType(RndvMtMrHsDetails))>
Public Class RndvMtMr : Inherits BaseEntity : Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
#Region "EF properties"
    <EntityKey(1)>
    Public Property MT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property CP As Decimal
    Public Property L_DETECTION_LIMIT As Double?
    Public Property L_DETERM_LIMIT As Double?
    Public Property H_DETERM_LIMIT As Double?
    Public Property H_DETECTION_LIMIT As Double?
    Public Property UNIT As String

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.CLASS, later assignments are silently
            ' dropped; before that, any value is accepted. Example: setting "A", then the CLASS
            ' description, then "B" leaves the CLASS description in place.
            If mWHAT <> RnDCommon.Enums.What.[CLASS].GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Defaults to True for every new instance unless a caller sets it otherwise.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

#Region "Virtual Properies and Methods redefined form virtual DTO"
    'aplicotion logic properties
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

#Region ".ctor"
#End Region

    Public Overridable Property RndvMt As RndvMt
    Public Overridable Property RndvCp As RndvCp

End Class
