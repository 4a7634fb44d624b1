' Entity row that stores an attribute value (VALUE, with AU, AU_VERSION and AUSEQ) for an item
' identified by the five-part key ROOT_PARENT_ID, VERSION, IP, IP_VERSION and SEQ. The
' HistoryTable attribute ties its history to RndvPtHs. The IAuditable members (WHAT,
' WHAT_DESCRIPTION, TR_SEQ, EV_SEQ, EnableHistory) carry audit data, and AuditableEntity hands the
' entity itself to code that works through IHasAuditableEntity. RndvAu navigates to the related
' RndvAu entity.
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Model.EF.Attributes 

<RnD.Model.EF.Attributes.HistoryTable(GetType(RndvPtHs))>
Partial Public Class RndvPtIpAu
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity
    Public Sub New()
        ' History is on for every new instance, so opting out means setting EnableHistory to False
        ' after construction.
        EnableHistory = True
    End Sub

    ''' <summary>
    ''' PT is auto-implemented, so its hidden backing field is _PT, and ROOT_PARENT_ID below reads
    ''' and writes that same field. The two properties are aliases: setting PT = 7 makes
    ''' ROOT_PARENT_ID return 7, and the reverse also holds.
    ''' </summary>
    Public Property PT As Decimal
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal
        Get
            Return _PT
        End Get
        Set(value As Decimal)
            _PT = value
        End Set
    End Property

    Private _VERSION As Decimal
    ''' <summary>
    ''' Ordinals 1 through 5 give the composite key order ROOT_PARENT_ID, VERSION, IP, IP_VERSION,
    ''' SEQ.
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property

    Private _IP As Decimal
    <EntityKey(3)>
    Public Property IP As Decimal
        Get
            Return _IP
        End Get
        Set(value As Decimal)
            _IP = value
        End Set
    End Property

    Private _IP_VERSION As Decimal
    <EntityKey(4)>
    Public Property IP_VERSION As Decimal
        Get
            Return _IP_VERSION
        End Get
        Set(value As Decimal)
            _IP_VERSION = value
        End Set
    End Property

    Private _SEQ As Decimal
    <EntityKey(5)>
    Public Property SEQ As Decimal
        Get
            Return _SEQ
        End Get
        Set(value As Decimal)
            _SEQ = value
        End Set
    End Property
    ''' <summary>
    ''' AU, AU_VERSION and AUSEQ have no EntityKey attribute, so they identify the attribute without
    ''' being part of this row's key.
    ''' </summary>
    Public Property AU As Decimal
    Public Property AU_VERSION As Decimal
    Public Property AUSEQ As Decimal
    Public Property VALUE As String
    <Obsolete>
    Public Property VALUE_MAIN As String
    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' ObjectCreated is sticky, as in RndvPlAu. Once mWHAT holds its description, later
            ' assignments are silently ignored. Any other current value, including an unset one,
            ' can still be overwritten.
            If mWHAT <> EnumExtensions.GetDescription(Common.Enums.What.ObjectCreated) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returning the instance itself means audit code that reaches it through
            ' IHasAuditableEntity reads and changes this object's own WHAT and sequence fields.
            Return Me
        End Get
    End Property
    Public Overridable Property RndvAu As RndvAu
    Public Overrides Function ToString() As String
        ' The text form is built by RnDConnection.GetStringFunction, not by this class.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
