' Entity classes for audit history rows and access rights, mapped through the Entity Framework
' model these types belong to. The standard history classes hold one entry per event, with who,
' what, when and why. The details classes hold one property change each, as a name with old and
' new text values. Both kinds carry the TR_SEQ and EV_SEQ pair their audit interfaces require, and
' every class formats itself through RnDConnection.GetStringFunction. RndvWsIcAc stores its access
' right as a string and converts it to and from the AccessRight enum on each access.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes

Partial Public Class RndvWsAuHsDetails


    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity

    ''' <summary>
    ''' Only chains to the BaseEntity constructor, which gives Entity Framework the parameterless
    ''' constructor it needs to materialize rows.
    ''' </summary>
    Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' WS, AU and AUSEQ together form the composite key, in the order given by the EntityKey
    ''' numbers 1 to 3.
    ''' </summary>
    <EntityKey(1)>
    Public Property WS As Decimal

    <EntityKey(2)>
    Public Property AU As Decimal

    <EntityKey(3)>
    Public Property AUSEQ As Decimal
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets escape the Property keyword so the member can keep the column name PROPERTY;
    ''' both values are kept as strings whatever type the changed property has.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    ''' <summary>
    ''' Formatting is delegated to RnDConnection, so all these entities share one text form.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class   'RndvWsAuHsDetails

Partial Public Class RndvWsHs

    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IStandardAuditEntity


    Sub New()
        MyBase.New()

    End Sub

    <EntityKey(1)>
    Public Property WS As Decimal

    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset with the logged time, so entries written in different time
    ''' zones stay comparable.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS

    ''' <summary>
    ''' Nullable, so an entry may carry no language.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements Common.History.IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class   'RndvWsHs


Partial Public Class RndvWsHsDetails


    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity

    Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Unlike RndvWsAuHsDetails, only WS is marked as a key here.
    ''' </summary>
    <EntityKey(1)>
    Public Property WS As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class   'RndvWsHsDetails

Partial Public Class RndvWsIcAc
    Inherits BaseEntity
    Implements IEntity
    Implements Common.Interfaces.IAccessRightEntity

    ''' <summary>
    ''' Backing field for AR_STR, the stored string form of the access right.
    ''' </summary>
    Private _AR_STR As String

    Sub New()
        MyBase.New()

    End Sub

    <EntityKey(1)>
    Public Property WS As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal

    Public Property UP As Decimal Implements Common.Interfaces.IAccessRightEntity.UP
    Public Property US As Decimal Implements Common.Interfaces.IAccessRightEntity.US

    ''' <summary>
    ''' Marked obsolete so callers use AccessRight instead; the setter is protected, so code outside
    ''' the class hierarchy can change the string only through the AccessRight setter.
    ''' </summary>
    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' A typed view over AR_STR with no cache: each get parses the stored string again, and each
    ''' set replaces it.
    ''' </summary>
    Public Property AccessRight As AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            ' Conversion of the string, including an unset AR_STR, is left entirely to
            ' EdmFunctions.ConvertAccessRight.
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            ' Stores the description that EnumExtensions.GetDescription gives for the value, so a
            ' later get returns the same value only if ConvertAccessRight accepts that text.
            AR_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Overridable so Entity Framework can override it in a proxy and lazily load the related
    ''' RndvWsIc.
    ''' </summary>
    Public Overridable Property RndvWsIc As RndvWsIc

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class   'RndvWsIcAc

Partial Public Class RndvWsIcAuHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity


    ''' <summary>
    ''' A five-part key: WS, IC and ICNODE, followed by AU and AUSEQ, numbered 1 to 5 in that order.
    ''' </summary>
    <EntityKey(1)>
    Public Property WS As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property AU As Decimal
    <EntityKey(5)>
    Public Property AUSEQ As Decimal
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class   'RndvWsIcAuHsDetails

Partial Public Class RndvWsIcHs
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IStandardAuditEntity

    ''' <summary>
    ''' Keyed by WS, IC and ICNODE, the same three columns that key RndvWsIcAc.
    ''' </summary>
    <EntityKey(1)>
    Public Property WS As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal

    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS

    Public Property LANG_ID As Nullable(Of Decimal) Implements Common.History.IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class   'RndvWsIcHs
