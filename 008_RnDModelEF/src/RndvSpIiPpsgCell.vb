' Holds one grid cell, identified by six ordered key properties, with a numeric VALUE and a
' localizable text VALUE_S. VALUE_S follows the same pattern as other localizable values: with a
' language delegate set, each assignment goes to the delegate first and reads return the last
' assigned or the stored computed text. LY_DSP_TITLE also switches its source on the delegate, but
' its setter never calls it. The cell keeps its own format in InternalFormat and exposes the
' delegate publicly as AddLanguageInstanceDelegate.
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvSpIcHs))>
<HistoryDetails(GetType(RndvSpIiPpsgCellHsDetails))>
Partial Public Class RndvSpIiPpsgCell
    Inherits BaseEntity
    Implements IPPSGCellEntity
    Implements IPPSGEntity
    Implements IEventRules, IHasLocalizableValue, IPPSGCellEntityWithAttributes,
               IHasLanguageEntity
    Implements IHasAuditableEntity

    Public Sub New()
        ' Copies the stored computed text so that a read in delegate mode before any assignment
        ' returns it.
        VALUE_S_COMPUTED_TEMP = VALUE_S_COMPUTED
        EnableHistory = True
        Me.RndvSpIiPpsgCellLang = New HashSet(Of RndvSpIiPpsgCellLang)
    End Sub


    ''' <summary>
    ''' A pass-through to VALUE_S, so normalization and the delegate call apply here too.
    ''' </summary>
    <IgnoreTrack>
    Public Property VALUE__S As String
        Get
            Return VALUE_S
        End Get
        Set(value As String)
            VALUE_S = value
        End Set
    End Property


    <Filterable, IgnoreTrack>
    Public Property LY_DSP_TITLE As String
        Get
            ' The setter only writes LY_DSP_TITLE_MAIN. While a delegate is set, a new title is
            ' not seen through this getter; it returns LY_DSP_TITLE_COMPUTED.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then Return LY_DSP_TITLE_COMPUTED
            Return LY_DSP_TITLE_MAIN
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            LY_DSP_TITLE_MAIN = value
        End Set
    End Property

    Public Property InternalFormat As String Implements IPPSGCellEntityWithAttributes.InternalFormat

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Format is private and returns whatever callers placed in InternalFormat.
            Return InternalFormat
        End Get
    End Property

    Private Property VALUE_S_COMPUTED_TEMP As String
    Private mVALUE_S_SET As Boolean
    <IgnoreTrack>
    Public Property VALUE_S As String Implements IHasLocalizableValue.VALUE, IPPSGCellEntityWithAttributes.VALUE_S, IPPSGCellEntity.VALUE_S
        Get
            ' With a delegate set, this returns the value last set through VALUE_S, or the
            ' stored VALUE_S_COMPUTED, rather than VALUE_S_MAIN.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' For example, assigning "  " stores Nothing and sets the flag, so with a delegate
                ' the getter then returns Nothing, not VALUE_S_COMPUTED.
                If mVALUE_S_SET Then Return VALUE_S_COMPUTED_TEMP
                Return VALUE_S_COMPUTED
            End If
            Return VALUE_S_MAIN
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            ' The delegate runs before VALUE_S_MAIN changes. Single requires exactly one cached
            ' entry named VALUE_S for this type.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSpIiPpsgCell").Single(Function(x) x.Name = "VALUE_S"), value, Me)
            VALUE_S_MAIN = value

            VALUE_S_COMPUTED_TEMP = value
            mVALUE_S_SET = True
        End Set
    End Property

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Public name of the language delegate, set by callers that create a new value.
    ''' </summary>
    <IgnoreSerialization>
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
        Get
            ' Reads and writes the same private delegate, so setting it here switches VALUE_S and
            ' LY_DSP_TITLE to delegate mode.
            Return UpdateLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            UpdateLanguageInstanceDelegate = value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' A new list each call, so changes to it do not reach the collection.
            Return Me.RndvSpIiPpsgCellLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property


    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Return
        ' Items that are not RndvSpIiPpsgCellLang fail the narrowing conversion on Add.
        Me.RndvSpIiPpsgCellLang.Add(aLangEntity)
    End Sub

    ''' <summary>
    ''' The key order is SP, SP_VERSION, IC, ICNODE, IINODE, PR_SEQ. LY_SEQ and the layout fields
    ''' below are not part of the key.
    ''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal
    ' Unique ID: the complete property list needed in order to identifiy a row

    <EntityKey(3)> Public Property IC As Decimal
    <EntityKey(4)> Public Property ICNODE As Decimal
    <EntityKey(5)> Public Property IINODE As Decimal
    <EntityKey(6)> Public Property PR_SEQ As Decimal

    Public Property LY_SEQ As Decimal Implements IPPSGCellEntity.LY_SEQ
    Public Property LY As Decimal
    Public Property LY_VERSION As Decimal
    Public Property ORDER_NUMBER As Decimal?
    <Obsolete>
    Public Overridable Property LY_DSP_TITLE_COMPUTED As String
    <Obsolete>
    Public Overridable Property LY_DSP_TITLE_MAIN As String
    <Obsolete>
    Public Overridable Property VALUE_S_MAIN As String
    <Obsolete>
    Public Overridable Property VALUE_S_COMPUTED As String
    ''' <summary>
    ''' This numeric value is separate from the text value, because IHasLocalizableValue.VALUE maps
    ''' to VALUE_S.
    ''' </summary>
    Public Property VALUE As Double? Implements IPPSGCellEntity.VALUE
    Public Property COL_TP As String Implements IPPSGCellEntity.COL_TP

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The ANONYMOUS description locks WHAT once stored, and reference comparison lets
            ' equal but distinct strings through the first test.
            If value IsNot mWHAT AndAlso mWHAT <> RnD.Common.Enums.What.ANONYMOUS.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Private Property mWHAT As String
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvSpIiPpsgRow As RndvSpIiPpsgRow
    Public Overridable Property RndvSpIiPpsgCellLang As ICollection(Of RndvSpIiPpsgCellLang)
    <Obsolete>
    Public Overrides Function ToString() As String
        ' Text is built by the shared RnDConnection function, not from the fields here.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
