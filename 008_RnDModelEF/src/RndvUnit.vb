' Holds a unit row with one localizable text, UNIT, plus a type code, a numeric factor and audit
' fields. UNIT goes through the language delegate the same way localizable descriptions do. Blank
' input becomes Nothing, the delegate receives the UNIT metadata when one is attached, and reads
' follow the side that was written. Language rows live in RndvUnitLang, which the constructor
' creates empty.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<Attributes.ObjectType(RnD.Common.Enums.ObjectType.Unit, 71)>
<HistoryTable(GetType(RndvUnitHs))>
<HistoryDetails(GetType(RndvUnitHsDetails))>
Public Class RndvUnit
    Inherits BaseEntity
    Implements IHasLanguageEntity, IEntity, Common.History.IAuditable, IHasAuditableEntity, IHasSequence

    ''' <summary>
    ''' The setter always refreshes UNIT_COMPUTED but writes UNIT_MAIN only without a delegate.
    ''' Example: with no delegate, assigning "  " stores Nothing in both fields, and a read returns
    ''' Nothing from UNIT_MAIN.
    ''' </summary>
    <IgnoreTrack>
    Public Property UNIT As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return UNIT_COMPUTED
            Else
                Return UNIT_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless exactly one localizable property named UNIT is listed for
                ' RndvUnit.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvUnit").Single(Function(x) x.Name = "UNIT"), value, Me)
            Else
                UNIT_MAIN = value
            End If
            UNIT_COMPUTED = value
        End Set
    End Property

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Returns a fresh list on each read; changes to it do not reach RndvUnitLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvUnitLang.Cast(Of ILanguageEntity)().ToList
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored; any other entity is added to RndvUnitLang.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvUnitLang.Add(aLangEntity)
        End If
    End Sub

    <EntityKey(1)>
    Public Property UNIT_ID As Decimal

    ''' <summary>
    ''' Read by UNIT while a delegate is attached; it can only be set from within this class or a
    ''' subclass.
    ''' </summary>
    Private _UNIT_COMPUTED As String
    <Obsolete>
    Public Property UNIT_COMPUTED As String
        Get
            Return _UNIT_COMPUTED
        End Get
        Protected Set(value As String)
            _UNIT_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Read and written by UNIT only when no delegate is attached.
    ''' </summary>
    Private _UNIT_MAIN As String
    <Obsolete>
    Public Property UNIT_MAIN As String
        Get
            Return _UNIT_MAIN
        End Get
        Protected Set(value As String)
            _UNIT_MAIN = value
        End Set
    End Property
    Public Property UNIT_TP As String
    Public Property CONV_FACTOR As Double

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converted from LOG_HS_STR on each read and stored back as GetDescription text on each write.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property


    Private Property mWHAT As String
    ''' <summary>
    ''' Once the Delete description is stored, later assignments are ignored, so a delete mark stays
    ''' in place.
    ''' </summary>
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.Delete.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' History recording is enabled by default.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvUnitLang As ICollection(Of RndvUnitLang)

    ''' <summary>
    ''' Starts with an empty language collection, so LanguageView and AttachLanguageEntity never
    ''' meet Nothing on a new instance.
    ''' </summary>
    Public Sub New()
        RndvUnitLang = New HashSet(Of RndvUnitLang)
    End Sub

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
