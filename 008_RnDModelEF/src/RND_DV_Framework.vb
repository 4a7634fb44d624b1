' Defines entity records for the change history of WF_TP rows and related IP and AU entries, in
' two shapes: header entries that record who changed what, when and why, and detail entries that
' each record one property's old and new value. Each class has a composite key whose parts are
' ordered by their EntityKey numbers. Every key starts with WF_TP and WF_TP_VERSION and adds parts
' for the deeper records. Both shapes carry TR_SEQ and EV_SEQ, and every class formats itself
' through RnDConnection.GetStringFunction.
Imports RnD.Model.EF.Attributes
Imports RnD.Common

Public Class RndvWfTpHs
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IStandardAuditEntity

    ''' <summary>
    ''' The EntityKey numbers set each part's position in the composite key: WF_TP comes first and
    ''' WF_TP_VERSION second.
    ''' </summary>
    <EntityKey(1)>
    Public Property WF_TP As Decimal
    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal
    ''' <summary>
    ''' WHO is numeric and WHO_DESCRIPTION holds text beside it, while WHAT and WHAT_DESCRIPTION are
    ''' both strings.
    ''' </summary>
    Public Property WHO As Decimal Implements RnD.Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements RnD.Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' A DateTimeOffset keeps the UTC offset together with the logged time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements RnD.Common.History.IStandardAuditEntity.WHY
    ''' <summary>
    ''' These two members map to IAuditEntity rather than IStandardAuditEntity, so code that sees
    ''' the entry only as an IAuditEntity can still read both sequences.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements RnD.Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so an entry may have no language set.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements RnD.Common.History.IStandardAuditEntity.LANG_ID

    ''' <summary>
    ''' Passes the entity itself to RnDConnection.GetStringFunction, so all five classes share one
    ''' output format that is defined in that function.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Detail counterpart of RndvWfTpHs with the same two-part key; each row holds a single changed
''' property instead of the who, what and why fields.
''' </summary>
Public Class RndvWfTpHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    <EntityKey(1)>
    Public Property WF_TP As Decimal
    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Bracketed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    ''' <summary>
    ''' Old and new values are stored as strings, whatever the type of the changed property.
    ''' </summary>
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Uses a five-part key that extends WF_TP and WF_TP_VERSION with SEQ, AU and AUSEQ, in that order.
''' </summary>
Public Class RndvWfTpIpAuHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    <EntityKey(1)>
    Public Property WF_TP As Decimal
    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal
    <EntityKey(3)>
    Public Property SEQ As Decimal
    <EntityKey(4)>
    Public Property AU As Decimal
    <EntityKey(5)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Header entries with a three-part key, WF_TP, WF_TP_VERSION and SEQ, and the same audit fields as
''' RndvWfTpHs.
''' </summary>
Public Class RndvWfTpIpHs
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IStandardAuditEntity

    <EntityKey(1)>
    Public Property WF_TP As Decimal
    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal
    <EntityKey(3)>
    Public Property SEQ As Decimal

    Public Property WHO As Decimal Implements RnD.Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements RnD.Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements RnD.Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements RnD.Common.History.IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Nullable(Of Decimal) Implements RnD.Common.History.IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' The third key part is IP and SEQ comes fourth, whereas RndvWfTpIpHs puts SEQ third, so the key
''' positions of the two classes do not line up one to one.
''' </summary>
Public Class RndvWfTpIpHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    <EntityKey(1)>
    Public Property WF_TP As Decimal
    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal
    <EntityKey(3)>
    Public Property IP As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
