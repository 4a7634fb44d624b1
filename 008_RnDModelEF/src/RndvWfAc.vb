' Grants one access right on the workflow WF to the pair UP and US, which fulfil
' IAccessRightEntity; the right is stored as text in AR_STR and read through the typed AccessRight
' property. Its audit state works as in the other auditable entities, with changes going to the
' history table RndvWfHs and no HistoryDetails attribute given, and RndvWf links the row to its
' workflow.
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes


''' <summary>
''' Represents the entity-type RndvWfAc which maps to the view/table-type RND.RNDV_WF_AC
''' </summary>
<HistoryTable(GetType(RndvWfHs))>
Public Class RndvWfAc
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IAccessRightEntity
#Region "Columns"

    <EntityKey(1)>
    Public Property WF As Decimal

    Public Property UP As Decimal Implements Common.Interfaces.IAccessRightEntity.UP

    Public Property US As Decimal Implements Common.Interfaces.IAccessRightEntity.US

    Private _AR_STR As String

    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property

    Public Property AccessRight As Common.Enums.AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            ' Shares the backing field with AR_STR: ConvertAccessRight parses the stored text, and
            ' the setter writes the enum's description.
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal Value As Common.Enums.AccessRight)
            AR_STR = Value.GetDescription
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' After WHAT becomes the TR_VERB_SCOPE description, further sets are ignored.
            If Not mWHAT = Common.Enums.What.TR_VERB_SCOPE.GetDescription Then mWHAT = value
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

#Region "Navigation properties"

    ''' <summary>
    ''' Overridable lets Entity Framework substitute a proxy that loads the workflow lazily.
    ''' </summary>
    Public Overridable Property RndvWf As RndvWf

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
