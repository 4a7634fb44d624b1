Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History

''' <summary>
''' History rows for this entity go to the RndvSpIcHs table, with details in
''' RndvSpIiPpsgRowHsDetails.
''' </summary>
<Attributes.HistoryTable(GetType(RndvSpIcHs))>
<Attributes.HistoryDetails(GetType(RndvSpIiPpsgRowHsDetails))>
Public Class [RndvSpIiPpsgRow]
    Inherits [BaseEntity]
    Implements RnD.Common.Interfaces.IEventRules
    Implements RnD.Common.Interfaces.IHasLanguageEntity
    Implements RnD.Common.Interfaces.IHasDescriptions
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IAuditable
    Implements RnD.Common.Interfaces.IHasAuditableEntity
    Implements RnD.Common.Interfaces.IPPSGEntity

    Public Sub New()
        ' History tracking is on for every new instance and must be switched off explicitly.
        EnableHistory = True
        ' The cell collection starts empty rather than Nothing, so callers can add cells at once.
        Me.RndvSpIiPpsgCell = New System.Collections.Generic.HashSet(Of RndvSpIiPpsgCell)
    End Sub

#Region "Old things from description"
    Public Property SHORT_DESC As String Implements Common.Interfaces.IHasDescriptions.SHORT_DESC
        Get
            Dim ret As String
            ' Reads return the computed text whenever a language delegate is attached, but the
            ' setter always writes the MAIN field, so a value just set may not be the value read
            ' back.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ret = SHORT_DESC_COMPUTED
            Else
                ret = SHORT_DESC_MAIN
            End If
            Return ret
        End Get
        Set(ByVal value As String)
            ' Blank or whitespace-only text is stored as Nothing, so an empty description and a
            ' missing one are the same.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            SHORT_DESC_MAIN = value
        End Set
    End Property


    Public Property DESCRIPTION As String Implements Common.Interfaces.IHasDescriptions.DESCRIPTION
        Get
            Dim ret As String
            ' Reads return the computed text whenever a language delegate is attached, but the
            ' setter always writes the MAIN field, so a value just set may not be the value read
            ' back.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ret = DESCRIPTION_COMPUTED
            Else
                ret = DESCRIPTION_MAIN
            End If
            Return ret
        End Get
        Set(ByVal value As String)
            ' Blank or whitespace-only text is stored as Nothing, so an empty description and a
            ' missing one are the same.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            DESCRIPTION_MAIN = value
        End Set
    End Property

#End Region


#Region "Language Table - Copy this code into translated entities"

    Public Property UpdateLanguageInstanceDelegate As [Interfaces].AddLanguageInstance Implements [Interfaces].IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' This code is formed like this so that it can be copied directly on entities
    ''' </summary>
    ''' <param name="aLangEntity"></param>
    ''' <remarks></remarks>
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As Common.Interfaces.ILanguageEntity) Implements [Interfaces].IHasLanguageEntity.AttachLanguageEntity
    End Sub

    ''' <summary>
    ''' A new empty list is built on every call, so items added to the returned collection are not
    ''' kept.
    ''' </summary>
    Friend ReadOnly Property LanguageView() As System.Collections.Generic.ICollection(Of Common.Interfaces.ILanguageEntity) Implements [Interfaces].IHasLanguageEntity.LanguageView
        Get
            Return New System.Collections.Generic.List(Of Common.Interfaces.ILanguageEntity)()
        End Get
    End Property

#End Region
    <System.Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_COMPUTED As String

    <System.Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String

    <System.Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_COMPUTED As String

    <System.Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String

    ''' <summary>
    ''' Primary key. For Finish Product.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property [SP] As Decimal
    ''' <summary>
    ''' Version of the finish product
    ''' </summary>
    <Attributes.EntityKey(2)>
    Public Property [SP_VERSION] As Decimal
    ''' <summary>
    ''' Impact category code
    ''' </summary>
    <Attributes.EntityKey(3)>
    Public Property [IC] As Decimal
    ''' <summary>
    ''' Network number
    ''' </summary>
    <Attributes.EntityKey(4)>
    Public Property [ICNODE] As Decimal
    ''' <summary>
    ''' Connector inventory indicator node.
    ''' </summary>
    <Attributes.EntityKey(5)>
    Public Property [IINODE] As Decimal
    ''' <summary>
    ''' Part related process
    ''' </summary>
    Public Property [PR] As Decimal
    ''' <summary>
    ''' Version of the Part related process.
    ''' </summary>
    Public Property [PR_VERSION] As Decimal
    ''' <summary>
    ''' PR_SEQ is the eighth key part, while PR and PR_VERSION carry no key order.
    ''' </summary>
    <Attributes.EntityKey(8)>
    Public Property [PR_SEQ] As Decimal

    ''' <summary>
    ''' Unit for the co2eq column
    ''' </summary>
    Public Property [UNIT] As String
    ''' <summary>
    ''' Language dependent field. Informs about the options stored in WHAT
    ''' </summary>
    Public Property [FORMAT] As String
    ''' <remarks>Should always be in english, and used to get the enum</remarks>
    <System.Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property
    Private _FREQ_TP_STR As String
    ''' <summary>
    ''' Field that computes FREQ_TP to its string value
    ''' </summary>
    Public Property [FREQ_TP] As FrequencyType
        Get
            ' FREQ_TP has no backing field of its own; each read converts FREQ_TP_STR, and each
            ' write stores the enum's description text.
            Return Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription
            'so far we don't do anything to update rnd_sp_il_ty_pt
        End Set
    End Property

    ''' <summary>
    ''' number of the order
    ''' </summary>
    Public Property [ORDER_NUMBER] As Nullable(Of Decimal)

    ''' <summary>
    ''' A field that stores the enum response to the WHAT. If there are other what-s in the future, 
    ''' this is the enum they need to implement. BEWARE THAT THIS HAS 0 AS DEFAULT. DO NOT MODIFY
    ''' </summary>
    ''' <remarks>Drop in replacement for the string version in ivf because this way we can log a time series</remarks>
    Private Property mWHAT As String

    Public Property [WHAT] As String Implements [Interfaces].IPPSGEntity.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What value 369, later assignments are ignored, so
            ' that value sticks until the field is changed through mWHAT.
            If mWHAT <> CType(369, What).GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' string version of what enum, necessary to be seen when converting to string without having the enum as well.
    ''' </summary>
    Public Property [WHAT_DESCRIPTION] As String Implements [Interfaces].IPPSGEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' Meaningless TR_SEQ, used in the former category of IPPSG. 
    ''' </summary>
    Public Property [TR_SEQ] As Decimal Implements [Interfaces].IPPSGEntity.TR_SEQ

    ''' <summary>
    ''' Unused but required for all sorts of methods
    ''' </summary>
    Public Property [EV_SEQ] As Decimal Implements [Interfaces].IPPSGEntity.EV_SEQ


#Region "Auditable implementation"
    ''' <summary>
    ''' EnableHistory is runtime state only and is not stored in the database.
    ''' </summary>
    <NotMapped>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    <NotMapped>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' This entity is audited as itself rather than through another entity.
            Return Me
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Primary key. For Finish Product.
    ''' </summary>
    Public Overridable Property [RndvSp] As RndvSp

    ''' <summary>
    ''' Usage and consumption of the process on the row
    ''' </summary>
    Public Overridable Property [RndvSpIiPpsgCell] As ICollection(Of RndvSpIiPpsgCell)

    Public Overrides Function ToString() As String
        ' The text comes from the shared connection helper, not from this entity's fields.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
